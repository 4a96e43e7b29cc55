' Five file kinds, with UNK as zero and so the value of an unset field.
Namespace ObjectFiltering
Public Enum SolidEdgeTypeEnum
    UNK
    PAR
    ASM
    PSM
    DFT
End Enum

End Namespace
