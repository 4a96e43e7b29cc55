''' <summary>
''' Settings of one site as a job carries them in JobDataObjectsPackage_cls.SiteDefs_Obj, so it has
''' a public parameterless constructor and public read/write properties. NxBOM_Analyse.RunShared
''' reads the native NX settings from it.
''' </summary>
<Serializable()>
Public Class SiteDef_cls

    Public Sub New()
        NativeNXLoadOptions_DPNE = ""
        NativeMetaDataRoot_DP = ""
        NativeBOM_DoReadFromCache = False
        NativeBOM_DoWriteFile = False
    End Sub

    ''' <summary>
    ''' NX load options file (UGII_LOAD_OPTIONS) for native parts of this site.
    ''' </summary>
    Public Property NativeNXLoadOptions_DPNE As String

    ''' <summary>
    ''' Root folder of the native metadata, where BOM files are cached.
    ''' </summary>
    Public Property NativeMetaDataRoot_DP As String

    Public Property NativeBOM_DoReadFromCache As Boolean

    Public Property NativeBOM_DoWriteFile As Boolean

End Class
