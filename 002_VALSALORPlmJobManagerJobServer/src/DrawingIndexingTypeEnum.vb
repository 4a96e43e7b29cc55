''' <summary>
''' Kind of drawing indexing with UNK as zero; DIM is bracketed because Dim is a Visual Basic
''' keyword.
''' </summary>
Public Enum DrawingIndexingTypeEnum
    UNK
    TXT
    [DIM]
    PMI
End Enum
