''' <summary>
''' Names the process a BOM comparison is for; UnKown takes the implicit value zero, so an unset
''' field holds it.
''' </summary>
Public Enum BOMCompairForProcess_Enum
    UnKown
    P1_TcSiteCons
    P2_CMM
End Enum
