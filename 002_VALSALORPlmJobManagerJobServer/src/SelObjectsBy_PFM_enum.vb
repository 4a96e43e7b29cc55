''' <summary>
''' No member is 0, so an unset field matches no member.
''' </summary>
Public Enum SelObjectsBy_PFM_enum
    PFM_Ignor = 1
    PFM_No = 2
    PFM_Only = 4
End Enum
