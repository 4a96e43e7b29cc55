' Holds the data the job server gathers for one Solid Edge file and its checks. SolidEdge_cls is
' built from a job object: its constructor classifies the file by extension, creates a reference
' list only for assemblies, and passes the path into SolidEdgeProperties_cls.
' SolidEdgeProperties_cls derives name parts, dataset type strings and a cached MD5 text from that
' path. The dataset name and CLI name are built from the item-revision properties. The remaining
' classes hold named values and attribute or volume check results. Option Compare Text makes the
' Select Case extension matches below case-insensitive.
Option Compare Text

Imports System.Xml.Serialization
Imports NLog
Imports System.Runtime.Serialization

Public Class SolidEdgeProperties_cls

    'Variables of SolidEdge Document Properties (for Dataset)
    Public Property JobMgrObjectTbl_ID As Guid

    Property File_DPNE As String = "" 'SolidEdge Document Path
    ''' <summary>
    ''' File_NE, File_DP, File_E and File_N are not stored; each read parses the current File_DPNE
    ''' again, so they follow any later change to the path.
    ''' </summary>
    ReadOnly Property File_NE As String
        Get
            Return VALSALOR.Tools.JF_ToolsFile.ParsePath_NE(File_DPNE)
        End Get
    End Property
    ReadOnly Property File_DP As String
        Get
            Return VALSALOR.Tools.JF_ToolsFile.ParsePath_DP(File_DPNE)
        End Get
    End Property
    ''' <summary>
    ''' File_E is lowercased, so the extension Select Case blocks below match even when the path on
    ''' disk uses upper case.
    ''' </summary>
    ReadOnly Property File_E As String
        Get
            Return VALSALOR.Tools.JF_ToolsFile.ParsePath_E(File_DPNE).ToLower
        End Get
    End Property
    ReadOnly Property File_N As String
        Get
            Return VALSALOR.Tools.JF_ToolsFile.ParsePath_N(File_DPNE).ToLower
        End Get
    End Property
    ''' <summary>
    ''' Returns the text before the first "-" of File_NE, or "" when there is none; for example, a
    ''' File_NE of "AB-123.par" gives "AB". Contains and IndexOf here are ordinal and are not
    ''' affected by Option Compare Text.
    ''' </summary>
    ReadOnly Property FileNamePrefix As String
        Get
            If File_NE.Contains("-") Then
                Return File_NE.Substring(0, File_NE.IndexOf("-"c))
            Else
                Return ""
            End If

        End Get
    End Property

    Property DocumentNumber As String = "" 'TC Item-ID => DocumentNumber
    Property RevisionID As String = "" 'TC Rev-ID => REVISIONID
    Property VersionSequence As String = "01" 'TC Rev-Index => VERSIONSEQUENCE
    Property VersionType As String = "Normal" 'TC Rev-Index => VERSIONTYPE
    Property ProjectName As String = "" 'TC Project (Program Object) '=> PROJECTID
    Property PartVolume As Double? = Nothing 'Volume => VOLUME
    Property Finishing_Top As String = "" 'SE Property Finishing Top => FINISHINGTOP
    Property Finishing_Base As String = "" 'SE Property Finishing Base => FINISHINGBASE
    Property Material As String = "" 'SE Property Material => MATERIALSPEC
    Property Mass As Double? = Nothing 'SE Property Mass => MASS
    Property ReferencePart As String = "" 'SE Property Reference Part => DELTAWITH
    Property Subzerotreatment As String = "" 'SE Property Subzerotreatment => SUBZEROTREATMENT
    Property SurfaceArea As Double? = Nothing 'SE Property Surface Area => SURFACEAREA
    Property Treatment As String = "" 'SE Property Treatment => TREATMENT
    Property X_LEN As Double? = Nothing 'SE Property X_LEN>
    Property Y_LEN As Double? = Nothing 'SE Property Y_LEN>
    Property Z_LEN As Double? = Nothing 'SE Property Z_LEN>
    Public Property CreationDate As Date? = Nothing 'SE CreationDate (Assembly documents use the CreationDate property)
    Public Property OwningUser As String = ""
    Public Property OwningUserOrg As String = ""
    Public Property OwningGroup As String = ""
    Public Property ProjectID As String = ""
    ''' <summary>
    ''' Same split as FileNamePrefix, but on the lowercased File_N and with "01" as the fallback;
    ''' for example, "AB-123" gives "ab" and "AB123" gives "01".
    ''' </summary>
    ReadOnly Property PartNature As String
        Get
            If Me.File_N.Contains("-") Then
                Return Me.File_N.Substring(0, Me.File_N.IndexOf("-"c))
            Else
                Return "01"
            End If
        End Get
    End Property
    Public Property Subject As String = ""
    Public Property Category As String = ""
    Public Property Keywords As String = ""
    Public Property Title As String = ""
    Public Property Author As String = ""
    Public Property ItemPUID As String = ""
    Public Property ItemRevPUID As String = ""
    Public Property DatasetPUID As String = ""
    Public Property NamedRefPUID As String = ""
    Public Property ReleaseDate As String = ""
    Public Property ECONumber As String = ""
    Public Property UnitOfMeasure As String = ""

    ''' <summary>
    ''' Every extension, including unknown ones, yields "IMAN_specification".
    ''' </summary>
    ReadOnly Property DSReleationType As String
        Get
            Select Case Me.File_E
                Case ".asm"
                    Return "IMAN_specification" 'Relation doesn't exist "Reference"
                Case ".psm"
                    Return "IMAN_specification" 'Relation doesn't exist "Reference"
                Case ".par"
                    Return "IMAN_specification" 'Relation does exist and it its not the same
                Case ".dft"
                    Return "IMAN_specification" 'Relation doesn't exist "Reference"
                Case Else
                    Return "IMAN_specification"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' ".cfg" is reported as an assembly dataset type. Any unlisted extension gives "" rather than
    ''' an error.
    ''' </summary>
    ReadOnly Property DSObjectType As String
        Get
            Select Case Me.File_E
                Case ".asm"
                    Return "SE Assembly"
                Case ".cfg"
                    Return "SE Assembly"
                Case ".psm"
                    Return "SE SheetMetal"
                Case ".par"
                    Return "SE Part"
                Case ".dft"
                    Return "SE Draft"
                Case Else
                    Return ""
            End Select
        End Get

    End Property
    ReadOnly Property DSReferenceType As String
        Get
            Select Case Me.File_E
                Case ".asm"
                    Return "SE-assembly"
                Case ".psm"
                    Return "SE-sheetMetal"
                Case ".par"
                    Return "SE-part"
                Case ".dft"
                    Return "SE-draft"
                Case ".cfg"
                    Return "SE-Config"
                Case Else
                    Return ""
            End Select
        End Get
    End Property


    ''' <summary>
    ''' The Static local belongs to this instance and is set on the first read only. It hashes the
    ''' File_DPNE value at that moment, so setting File_DPNE afterwards does not change the result.
    ''' </summary>
    ReadOnly Property FileHashCode As String
        Get
            Static ReadOnly_FileHashCode As String = ComputeHashCode(File_DPNE)
            Return ReadOnly_FileHashCode
        End Get
    End Property

    ''' <summary>
    ''' Returns "" when the file does not exist or hashing throws, since the exception is swallowed.
    ''' Otherwise the MD5 bytes become BitConverter text: hyphen-separated upper-case hex pairs.
    ''' </summary>
    Private Function ComputeHashCode(ByVal File_DPNE_p) As String
        Dim Result_str As String = ""
        If System.IO.File.Exists(File_DPNE_p) Then
            Try
                Result_str = BitConverter.ToString(Tools.JF_HashCodes_Rev2015_01.ComputeHashcode(File_DPNE_p, Tools.JF_HashCodes_Rev2015_01.HashcodeAlgorithm.MD5))
            Catch ex As Exception

            End Try
        End If
        Return Result_str
    End Function

End Class 'SolidEdgeProperties
''' <summary>
''' Wraps one job object with its Solid Edge properties, its item-revision properties and, for
''' assemblies, the list of child references.
''' </summary>
Public Class SolidEdge_cls
    Public JobMgrObjectDataObj As JobServer.ObjectData_cls
    Public SolidEdgeProperties As New SolidEdgeProperties_cls
    Public SolidEdgeItemRevProps As New SolidEdge_IR_Properties_cls
    Public SolidEdgeReferences As List(Of SolidEdgeReference_cls) = Nothing
    Public SolidEdgeType As SolidEdgeTypeEnum = SolidEdgeTypeEnum.UNK
    ''' <summary>
    ''' Extensions other than the four listed leave SolidEdgeType as UNK. Only ".asm" creates
    ''' SolidEdgeReferences, so every other type keeps it Nothing.
    ''' </summary>
    Sub New(ByRef ObjectDataObj_p As JobServer.ObjectData_cls)
        MyBase.New()
        Me.JobMgrObjectDataObj = ObjectDataObj_p
        Select Case Tools.JF_ToolsFile.ParsePath_E(Me.JobMgrObjectDataObj.ObjectFs_DPNE).ToLower
            Case ".asm"
                Me.SolidEdgeType = SolidEdgeTypeEnum.ASM
                Me.SolidEdgeReferences = New List(Of SolidEdgeReference_cls)
            Case ".par"
                Me.SolidEdgeType = SolidEdgeTypeEnum.PAR
            Case ".psm"
                Me.SolidEdgeType = SolidEdgeTypeEnum.PSM
            Case ".dft"
                Me.SolidEdgeType = SolidEdgeTypeEnum.DFT
        End Select
        ' Done last so the properties object works from the same path the type was chosen from.
        Me.SolidEdgeProperties.File_DPNE = Me.JobMgrObjectDataObj.ObjectFs_DPNE
    End Sub

    ''' <summary>
    ''' Joins the item ID (with prefix) and revision with "/"; for example, "X-100" and "A" give
    ''' "X-100/A".
    ''' </summary>
    ReadOnly Property DSObjectName As String
        Get
            Return String.Format("{0}/{1}", SolidEdgeItemRevProps.ItemIDWithPrefix, SolidEdgeItemRevProps.RevID)
        End Get
    End Property

    ReadOnly Property SolidEdgeDatasetCLIName As String
        Get
            ' The object type is passed lowercased, for example "se part" for a .par file, and ""
            ' when the extension is not recognised.
            Return ObjectCliName_cls.ObjectCliName_gen(SolidEdgeItemRevProps.ItemIDWithPrefix, SolidEdgeItemRevProps.RevID, Me.DSObjectName, SolidEdgeProperties.DSObjectType.ToLower)
        End Get
    End Property

    ''' <summary>
    ''' Needs SolidEdgeReferences to exist, which the constructor guarantees only for .asm files.
    ''' Each reference records this object's table ID and path as the parent, plus the given child
    ''' path.
    ''' </summary>
    Public Sub AddReference(ChildFile_DPNE_p As String, Optional NatureLink_p As SENatureLinkEnum = SENatureLinkEnum.UNK)
        Dim objSolidEdgeReference As New SolidEdgeReference_cls(Me.JobMgrObjectDataObj.Objects_tbl_ID, Me.JobMgrObjectDataObj.ObjectFs_DPNE, ChildFile_DPNE_p, NatureLink_p)
        SolidEdgeReferences.Add(objSolidEdgeReference)
    End Sub

End Class 'SolidEdge_cls

''' <summary>
''' Pairs a name with an arbitrary value and remembers the runtime type of that value.
''' </summary>
Public Class GenericValue_cls
    Sub New(Name_p As String, Value_p As Object)
        Me.Name = Name_p
        Me.Value = Value_p
        ' Type stays Nothing when Value is Nothing, so code reading Type must allow for that.
        If Me.Value IsNot Nothing Then Me.Type = Me.Value.GetType
    End Sub

    ''' <summary>
    ''' Millisecond-precision, sortable date-time layout.
    ''' </summary>
    Public Const DateTimeFormat = "yyyy-MM-dd HH:mm:ss.fff"

    Property Name As String = ""
    Property Value As Object = Nothing
    Property Type As Type
    ''' <summary>
    ''' Date.MinValue marks that no time has been set.
    ''' </summary>
    Property dateTime As Date = Date.MinValue

End Class

''' <summary>
''' Collects the attribute and prototype-volume check results for a job, together with the file path
''' for each set of results.
''' </summary>
Public Class CheckBoxDataCollection_cls
    Sub New()
    End Sub
    Property JobDataObj As JobData_cls
    Property AttributeDataCollFile_DPNE As String
    ''' <summary>
    ''' The result lists are created empty with the instance, so items can be added without creating
    ''' them first.
    ''' </summary>
    Property AttributeResults As New List(Of AttributeResult_cls)

    Property PrototypeVolumeDataCollFile_DPNE As String
    Property PrototypeVolumeResults As New List(Of VolumeResult_cls)

    Public Property TempObjectDataCurrentObj As ObjectData_cls

End Class

Public Class VolumeResult_cls

    ''' <summary>
    ''' Stores the values exactly as given and computes nothing. Note the parameter order: the
    ''' centre-of-gravity distance comes before the moment-of-inertia distance, unlike the order of
    ''' the properties.
    ''' </summary>
    Public Sub New(ObjectDataObj_p As JobServer.ObjectData_cls, ValuePre_p As Double, ValuePost_p As Double, VolumeDifABS_p As Double, VolumeDifPercentage_p As Double, COfGrav3Ddist_p As Double, MOfIn3Ddist_p As Double)
        Me.ValuePre = ValuePre_p
        Me.ValuePost = ValuePost_p
        Me.VolumeDifABS = VolumeDifABS_p
        Me.VolumeDifPercentage = VolumeDifPercentage_p
        Me.ObjectDataObj = ObjectDataObj_p
        Me.COfGrav3Ddist = COfGrav3Ddist_p
        Me.MOfIn3Ddist = MOfIn3Ddist_p
    End Sub

    Property ObjectDataObj As JobServer.ObjectData_cls
    Property ValuePre As Double = 0
    Property ValuePost As Double = 0
    Property VolumeDifABS As Double = 0
    Property VolumeDifPercentage As Double = 0
    Property MOfIn3Ddist As Double = 0
    Property COfGrav3Ddist As Double = 0

End Class
