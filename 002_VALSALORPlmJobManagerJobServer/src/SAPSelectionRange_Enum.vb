''' <summary>
''' DOCTYPE is 0 and the default of an unset field.
''' </summary>
Public Enum SAPSelectionRange_Enum
    DOCTYPE '' was used until now
    DTYPE
End Enum
