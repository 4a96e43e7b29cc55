''' <summary>
''' Chooses one of three ways to find BOM references; UnKown takes the implicit value zero, which an
''' unset field holds.
''' </summary>
Public Enum BOMCompairBOMRefFindMethode_Enum
    UnKown
    M1_byBOMPuid
    M2_byBOMData
    M3_byAutomation
End Enum
