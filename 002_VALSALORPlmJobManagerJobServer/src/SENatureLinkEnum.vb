''' <summary>
''' UNK is 0, so an unset field reads as UNK.
''' </summary>
Public Enum SENatureLinkEnum
    UNK
    BOM
    LINK
End Enum
