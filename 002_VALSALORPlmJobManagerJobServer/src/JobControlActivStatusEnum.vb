''' <summary>
''' Inactiv is 0 and Activ is 1, while UNK comes last as 2, so an unset field reads Inactiv rather
''' than UNK.
''' </summary>
Public Enum JobControlActivStatusEnum
    Inactiv = 0
    Activ
    UNK
End Enum
