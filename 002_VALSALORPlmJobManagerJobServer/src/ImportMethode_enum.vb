''' <summary>
''' Members are numbered from zero in declaration order, so reordering them changes any stored
''' numeric value.
''' </summary>
Public Enum ImportMethode_enum
    UseImportControlSettings ' = 0
    ImportUpdate ' = 1
    Sync_Items
    Sync_Ir
    Sync_Ir_ImportUpdate
    Sync_All_ImportUpdate
    Sync_NeedUpdateRunAndStop
End Enum
