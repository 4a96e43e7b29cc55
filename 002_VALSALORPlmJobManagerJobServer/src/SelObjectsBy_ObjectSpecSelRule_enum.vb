''' <summary>
''' NotInUse is 0, the value of an unset field.
''' </summary>
Public Enum SelObjectsBy_ObjectSpecSelRule_enum
    NotInUse
    DS_of_IR
    ALL_of_ITEM
End Enum
