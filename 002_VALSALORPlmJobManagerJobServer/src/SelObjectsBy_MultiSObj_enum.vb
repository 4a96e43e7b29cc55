''' <summary>
''' Values step by ten; none is 0, so an unset field matches no member.
''' </summary>
Public Enum SelObjectsBy_MultiSObj_enum
    S_Obj = 10
    R_Obj = 20
    SR_Obj = 30

End Enum
