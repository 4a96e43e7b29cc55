''' <summary>
''' Selects which additional data to add; NotInUse is zero and the other three members take the
''' separate bit values 1, 2 and 4.
''' </summary>
Public Enum AddAdditional_Data_enum
    NotInUse = 0
    ITEM = 1
    IR = 2
    ITEM_IR = 4
End Enum
