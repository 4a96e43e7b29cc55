Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' Contains all Data to be processed by the MasterTool
''' parameters of the JobData.xml expected by MasterTool
''' </summary>
''' <remarks></remarks>
Public Class JobDataObjectsPackage_cls
    Implements IEquatable(Of JobDataObjectsPackage_cls)


    Public Enum JobDataXmlFileType
        ''' <summary>
        ''' Data before MasterTool processing
        ''' </summary>
        ''' <remarks></remarks>
        JobData1ToProcess_xml

        ''' <summary>
        ''' Data after MasterTool processing
        ''' </summary>
        ''' <remarks></remarks>
        JobData2Result_xml

        ''' <summary>
        ''' MasterTool is able to save intermediate Data here 
        ''' </summary>
        ''' <remarks></remarks>
        JobData3Temp_xml

    End Enum

    Private Shared JF_ObjectSerialization_Obj As New VALSALOR.Tools.JF_ObjectSerialization_cls

    ''' <summary>
    ''' The XML reader also runs this constructor, so the object set and site list exist even when
    ''' the file has no such elements. JobData_Obj is not created here and stays Nothing until set
    ''' or read.
    ''' </summary>
    Public Sub New()
        ObjectDataSet_Obj = New ObjectDataSet_cls
        SiteDefs_Obj = New List(Of SiteDef_cls)
        JobDataObjectsPackageStatistic_Obj = New JobDataObjectsPackageStatistic_cls(Me)
    End Sub

    Public Property JobData_Obj() As JobData_cls
    Public Property ObjectDataSet_Obj() As ObjectDataSet_cls
    Public Property SiteDefs_Obj() As List(Of SiteDef_cls)
    ''' <summary>
    ''' Not written to XML. After ReadFromXml the statistics object comes from the constructor,
    ''' built with the newly read package.
    ''' </summary>
    <XmlIgnore()> Public Property JobDataObjectsPackageStatistic_Obj() As JobDataObjectsPackageStatistic_cls

    Public Function AddObjectTry(ByVal ObjectData_p As ObjectData_cls) As Boolean
        Return ObjectDataSet_Obj.AddObjectTry(ObjectData_p)
    End Function
    Public Sub AddOrUpdateObject(ByVal ObjectData_p As ObjectData_cls)
        ObjectDataSet_Obj.AddOrUpdateObject(ObjectData_p)
    End Sub
    Public Function ObjectDataTryGet(ByVal uniqueIdentifier As ObjectDataUniqueIdentifier_cls, ByRef objectData As ObjectData_cls) As Boolean
        Return ObjectDataSet_Obj.ObjectDataTryGet(uniqueIdentifier, objectData)
    End Function

    Public Shared Function get_JobDataXml_DPNE(ByVal JobRoot_DP As String, ByVal JobDataXmlFileType As JobDataXmlFileType) As String
        Return Path.Combine(JobRoot_DP, get_JobDataXml_NE(JobDataXmlFileType))
    End Function
    Public Shared Function get_JobDataXml_NE(ByVal JobDataXmlFileType As JobDataXmlFileType) As String
        Select Case JobDataXmlFileType
            Case JobDataXmlFileType.JobData1ToProcess_xml
                Return "JobData1ToProcess.xml"
            Case JobDataXmlFileType.JobData2Result_xml
                Return "JobData2Result.xml"
            Case JobDataXmlFileType.JobData3Temp_xml
                Return "JobData3Temp.xml"
            ' Covers values outside the three named cases. For example, an enum cast from 7 gives
            ' "7.xml".
            Case Else
                Return JobDataXmlFileType.ToString & ".xml"
        End Select
    End Function
    Public Function WriteToXml(ByVal JobRoot_dp As String, ByVal JobDataXmlFileType_p As JobDataXmlFileType) As VALSALOR.Tools.JF_Return_cls
        Return WriteToXml(get_JobDataXml_DPNE(JobRoot_dp, JobDataXmlFileType_p))
    End Function
    Public Function MoveToXml(ByVal JobRoot_dp As String, ByVal JobDataXmlFileType_p As JobDataXmlFileType, ByVal MoveInto_DP As String) As VALSALOR.Tools.JF_Return_cls
        Dim ReturnValues_Obj As New VALSALOR.Tools.JF_Return_cls
        Try
            ' A missing source file is not an error; the result comes back without an exception.
            If File.Exists(get_JobDataXml_DPNE(JobRoot_dp, JobDataXmlFileType_p)) Then
                File.Move(get_JobDataXml_DPNE(JobRoot_dp, JobDataXmlFileType_p), get_JobDataXml_DPNE(MoveInto_DP, JobDataXmlFileType_p))
            End If
        Catch Exception_p As Exception
            ' Failures are returned in Ex, not thrown. One example is File.Move finding that the
            ' target file already exists.
            ReturnValues_Obj.Ex = Exception_p
        End Try
        Return ReturnValues_Obj
    End Function

    Public Shared ReadOnly Property JobDataObjectsPackageEncoding As Encoding
        Get
            ' Reading and writing both use code page 1252, so a file written here reads back with
            ' the same code page. Characters outside Windows-1252 cannot be stored as they are.
            Return Encoding.GetEncoding(1252)
        End Get
    End Property

    Public Shared Function DeleteXml(ByVal JobRoot_dp As String, ByVal JobDataXmlFileType_p As JobDataXmlFileType) As Boolean
        Return VALSALOR.Tools.JF_ToolsFile.FileDelete(get_JobDataXml_DPNE(JobRoot_dp, JobDataXmlFileType_p))
    End Function
    Public Function WriteToXml(ByVal JobDataXml_DPNE As String) As VALSALOR.Tools.JF_Return_cls

        ' A Static local in an instance method is kept per package instance. It is created on the
        ' first write and reused on later writes of the same package.
        Static ProcessStateInterpreted_Obj As New ProcessStateInterpreted_cls

        ' Writing changes the package before it is saved. Each object gets its default result
        ' groups and a recomputed process state, and an empty result code becomes "UNK-01". Saving
        ' twice may therefore not give the same data that was loaded.
        For Each ObjectData_Obj In ObjectDataSet_Obj.Values
            ObjectData_Obj.ProcessData_Obj.ResultSetbyDefaultResGroups(False, ":"c, False)
            ObjectData_Obj.ObjectProcStateColStatusCur = ProcessStateInterpreted_Obj.ProcessStateInterpreted(ObjectData_Obj, JobData_Obj)
            If ObjectData_Obj.ProcessData_Obj.ProcessResultCode = "" Then
                ObjectData_Obj.ProcessData_Obj.ProcessResultCode = "UNK-01"
            End If
        Next
        ' 1/1/1900 is treated as "end not set yet". Only then is the end time stamped with the
        ' current local time, so an existing end time is kept. A package without job data is
        ' written without it.
        If Me.JobData_Obj IsNot Nothing AndAlso Me.JobData_Obj.ProcessEntireTimeEnd = #1/1/1900# Then
            Me.JobData_Obj.ProcessEntireTimeEnd = Now
        End If

        JF_ObjectSerialization_Obj.WriteToXML_DPNE(Me, JobDataXml_DPNE, JobDataObjectsPackageEncoding, Nothing)
        ' The serializer instance is Shared by all packages, so its ReturnValues are read right
        ' after this write.
        Return JF_ObjectSerialization_Obj.ReturnValues
    End Function

    Public Shared Function ReadFromXml(ByVal JobRoot_dp As String, ByVal JobDataXmlFileType_p As JobDataXmlFileType) As JobDataObjectsPackage_cls

        Return ReadFromXml(get_JobDataXml_DPNE(JobRoot_dp, JobDataXmlFileType_p))
    End Function
    Public Shared Function ReadFromXml(ByVal JobDataXml_DPNE As String) As JobDataObjectsPackage_cls

        Return JF_ObjectSerialization_Obj.ReadFromXML_DPNE(Of JobDataObjectsPackage_cls)(JobDataXml_DPNE, JobDataObjectsPackageEncoding, Nothing)

    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If Object.ReferenceEquals(Nothing, obj) Then
            Return False
        End If
        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If
        ' The type must match exactly. An instance of a derived class never equals a base
        ' instance, even with the same data.
        If obj.GetType() IsNot GetType(JobDataObjectsPackage_cls) Then
            Return False
        End If
        Return Equals(DirectCast(obj, JobDataObjectsPackage_cls))
    End Function
    Public Overloads Function Equals(other As JobDataObjectsPackage_cls) As Boolean Implements IEquatable(Of JobDataObjectsPackage_cls).Equals
        If Object.ReferenceEquals(Nothing, other) Then
            Return False
        End If
        If Object.ReferenceEquals(Me, other) Then
            Return True
        End If
        ' SiteDefs_Obj and the statistics are not compared, so packages that differ only there
        ' count as equal.
        Return Object.Equals(other.JobData_Obj, Me.JobData_Obj) AndAlso Object.Equals(other.ObjectDataSet_Obj, ObjectDataSet_Obj)
    End Function


    ''' <summary>
    ''' Hashes only JobData_Obj and ObjectDataSet_Obj, the same two members Equals compares, so
    ''' equal packages give equal hashes. Either member may be Nothing and is then skipped.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
        Dim hash As Long = 0
        'suitable nullity checks etc, of course :)
        If Me.JobData_Obj IsNot Nothing Then
            hash = (hash * 397) Xor Me.JobData_Obj.GetHashCode()
            ' Xor with an Integer hash widens it to Long with its sign, so a negative hash sets
            ' the upper 32 bits. This mask drops them again. For example, a member hash of -1
            ' becomes 4294967295 here.
            hash = hash And &HFFFFFFFFL  'Keep in int32 range
        End If
        If ObjectDataSet_Obj IsNot Nothing Then
            hash = (hash * 397) Xor ObjectDataSet_Obj.GetHashCode()
            hash = hash And &HFFFFFFFFL  'Keep in int32 range
        End If
        ' Clearing bit 31 keeps the value within Integer, so CInt cannot overflow. The result is
        ' never negative: 4294967295 becomes 2147483647.
        Return CInt(hash And &H7FFFFFFFL)
    End Function


End Class
<Serializable()> Public Class BOMData_cls
    Private Shared JF_ObjectSerialization_Obj As New VALSALOR.Tools.JF_ObjectSerialization_cls

    <XmlElement("BOMHeader")> Public Property BOMHeader_Obj() As BOMHeader_cls = New BOMHeader_cls
    <XmlElement("BOMLines")> Public Property BOMLines_Obj() As BOMLines_cls = New BOMLines_cls
    Public Sub SaveAsXml(ByVal WriteToFile_DPNE_p As String)
        JF_ObjectSerialization_Obj.WriteToXML_DPNE(Me, WriteToFile_DPNE_p, Nothing)
    End Sub
    Public Shared Function ReadFromXml(ByVal ReadFromFile_DPNE_p As String) As BOMData_cls
        Return JF_ObjectSerialization_Obj.ReadFromXML_DPNE(Of BOMData_cls)(ReadFromFile_DPNE_p, Nothing)
    End Function

End Class
<Serializable()> Public Class BOMHeader_cls
    Public Sub New()
        RestToDefaultValue()
    End Sub

    Public Sub RestToDefaultValue()
        fromIr = New Ir_cls
        ' Nothing means "not given", which is different from False or a zero date; it matches
        ' minOccurs="0".
        IsPrecise = Nothing
        CreationDateTime = Nothing
        LastModDateTime = Nothing
        LastStuctureSync = Nothing
        Notes = ""

    End Sub
    '    fromIr As Ir_cls; <xsd:element name="fromIr" type="JPDM_IR" minOccurs="0" maxOccurs="1"/>
    '  <xsd:element name="IsPrecise" type="xsd:boolean" minOccurs="0" maxOccurs="1"/>
    '  <xsd:element name="CreationDateTime" type="xsd:dateTime" minOccurs="0" maxOccurs="1"/>
    '  <xsd:element name="LastModDateTime" type="xsd:dateTime" minOccurs="0" maxOccurs="1"/>
    '  <xsd:element name="LastStuctureSync" type="xsd:dateTime" minOccurs="0" maxOccurs="1"/>
    '  <xsd:element name="Notes" type="xsd:string" minOccurs="0" maxOccurs="1"/>
    Public Property fromIr() As Ir_cls
    ''' <summary>
    ''' Nullable, so a missing element can be told apart from False.
    ''' </summary>
    Public Property IsPrecise() As Boolean?
    Public Property CreationDateTime() As DateTime?
    Public Property LastModDateTime() As DateTime?
    Public Property LastStuctureSync() As DateTime?
    Public Property Notes() As String
End Class
<Serializable()> Public Class BOMLines_cls

    Public Sub New()
        RestToDefaultValue()
    End Sub

    Public Sub RestToDefaultValue()
        BOMLines = New List(Of BOMLine_cls)
        BOMLines.Clear()
    End Sub

    ''' <summary>
    ''' Each line is written as a repeated BOMLine element directly inside the parent, with no
    ''' wrapper element. This matches the maxOccurs="unbounded" element.
    ''' </summary>
    <XmlElement("BOMLine")> Public Property BOMLines() As List(Of BOMLine_cls)

    ''  <xsd:element name="BOMLine" type="JPDM_IR" minOccurs="0" maxOccurs="unbounded"/>

End Class
<Serializable()> Public Class BOMLine_cls
    Public Sub New()
        RestToDefaultValue()
    End Sub
    Public Sub RestToDefaultValue()
        IR_Obj = New Ir_cls
        BOMLine_OcNs_Obj = New List(Of BOMLine_OcN_cls)
        BOMLine_OcNs_Obj.Clear()
        Pseq = ""
        ' All numbers start as Nothing, so a value that was never set is not confused with 0.
        BOML_qty_val = Nothing
        BOML_trf_rot00 = Nothing
        BOML_trf_rot01 = Nothing
        BOML_trf_rot02 = Nothing
        BOML_trf_rot10 = Nothing
        BOML_trf_rot11 = Nothing
        BOML_trf_rot12 = Nothing
        BOML_trf_rot20 = Nothing
        BOML_trf_rot21 = Nothing
        BOML_trf_rot22 = Nothing
        BOML_trf_per0 = Nothing
        BOML_trf_per1 = Nothing
        BOML_trf_per2 = Nothing
        BOML_trf_tra0 = Nothing
        BOML_trf_tra1 = Nothing
        BOML_trf_tra2 = Nothing
        BOML_trf_invscale = Nothing
        BOML_ref_designator = ""
        BOML_child_itemu = ""
        BOML_child_itemc = Nothing
        BOML_occurre_name = ""
        BOML_occurre_type = Nothing
        BOML_order_no = Nothing
    End Sub

    <XmlElement("IR")> Public Property IR_Obj() As Ir_cls

    <XmlElement("BOML_OcN_ptt_puid")> Public Property BOML_OcN_ptt_puid() As String 'that is the Puid used to get the new created BOMLine after Pseq

    Public Property Pseq() As String '<xsd:element name="Pseq" maxOccurs="1" type="xsd:string"/> '= Pseq value as on positon 1 in BOMLine Attribute list to build a reper to old Job workflow (ItemNameRev:Pseq)
    '  <xsd:element name="BOML_ptt_puid" maxOccurs="1" type="xsd:string"/> '= BOMLine Puid

    <XmlElement("OcNs")> Public Property BOMLine_OcNs_Obj() As List(Of BOMLine_OcN_cls)

    '  <xsd:element name="BOML_atm_puid" maxOccurs="1" type="xsd:string" minOccurs="0"/>  = parent attachment puid - only for OEM transfer used
    '  <xsd:element name="BOML_btm_puid" maxOccurs="1" type="xsd:string" minOccurs="0"/>  = BOM view revision puid
    Public Property BOML_qty_val() As Double? '<xsd:element name="BOML_qty_val" maxOccurs="1" type="xsd:double" minOccurs="0"/> = Quantity value
    Public Property BOML_trf_rot00() As Double?  '  <xsd:element name="BOML_trf_rot00" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot01() As Double?  '  <xsd:element name="BOML_trf_rot01" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot02() As Double?  '  <xsd:element name="BOML_trf_rot02" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot10() As Double?          '  <xsd:element name="BOML_trf_rot10" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot11() As Double?          '  <xsd:element name="BOML_trf_rot11" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot12() As Double?      '  <xsd:element name="BOML_trf_rot12" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot20() As Double?          '  <xsd:element name="BOML_trf_rot20" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot21() As Double?         '  <xsd:element name="BOML_trf_rot21" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_rot22() As Double?      '  <xsd:element name="BOML_trf_rot22" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_per0() As Double?         '  <xsd:element name="BOML_trf_per0" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_per1() As Double?          '  <xsd:element name="BOML_trf_per1" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_per2() As Double?         '  <xsd:element name="BOML_trf_per2" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_tra0() As Double?         '  <xsd:element name="BOML_trf_tra0" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_tra1() As Double?          '  <xsd:element name="BOML_trf_tra1" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_tra2() As Double?         '  <xsd:element name="BOML_trf_tra2" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_trf_invscale() As Double?   '<xsd:element name="BOML_trf_invscale" maxOccurs="1" type="xsd:double" minOccurs="0"/>
    Public Property BOML_ref_designator() As String    '  <xsd:element name="BOML_ref_designator" maxOccurs="1" type="xsd:string" minOccurs="0"/>
    Public Property BOML_child_itemu() As String   '<xsd:element name="BOML_child_itemu" maxOccurs="1" type="xsd:string" minOccurs="0"/>
    Public Property BOML_child_itemc() As Integer?  '<xsd:element name="BOML_child_itemc" maxOccurs="1" type="xsd:int" minOccurs="0"/>
    Public Property BOML_occurre_name() As String  '  <xsd:element name="BOML_occurre_name" maxOccurs="1" type="xsd:string" minOccurs="0"/>
    Public Property BOML_occurre_type() As Integer? '<xsd:element name="BOML_occurre_type" maxOccurs="1" type="xsd:int" minOccurs="0"/>
    Public Property BOML_order_no() As Integer?

    ''' <summary>
    ''' Uses the base Equals, so two lines are equal only when they are the same instance. Lines
    ''' with the same values are not equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property ForOutput() As String
        Get
            ' Used by ToString. It needs IR_Obj to be set, which RestToDefaultValue always does.
            Return String.Format("[IR:{0}][Pseq:{1}][BOMLOcNPuid:{2}]", Me.IR_Obj.ItemNameRev, Pseq, BOML_OcN_ptt_puid)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return ForOutput
    End Function

End Class

<Serializable()> Public Class BOMLine_OcN_cls
    Public Sub New()
        RestToDefaultValue()
    End Sub
    Public Sub RestToDefaultValue()
        Name = ""
        Value = ""
    End Sub

    ''' <summary>
    ''' Name and Value are written as XML attributes of the OcN element, not as child elements.
    ''' </summary>
    <XmlAttribute()> Public Property Name() As String
    <XmlAttribute()> Public Property Value() As String
End Class
<Serializable()> Public Class JobData4PostAction_cls
    ''' <summary>
    ''' This file name is not part of JobDataXmlFileType, so get_JobDataXml_NE never returns it.
    ''' </summary>
    Public Const JobData3PostAction_NE As String = "JobData4PostAction.xml"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' With XmlElement on the list, each action is written as its own repeated PostActions element
    ''' with no wrapper element.
    ''' </summary>
    <XmlElement("PostActions")> Public Property PostActions() As List(Of PostAction_cls) = New List(Of PostAction_cls)
    Private Shared JF_ObjectSerialization_Obj As New VALSALOR.Tools.JF_ObjectSerialization_cls
    Public Sub SaveAsXml(ByVal WriteToFile_DPNE_p As String)
        JF_ObjectSerialization_Obj.WriteToXML_DPNE(Me, WriteToFile_DPNE_p, Nothing)
    End Sub
    Public Shared Function ReadFromXml(ByVal ReadFromFile_DPNE_p As String) As JobData4PostAction_cls
        Return JF_ObjectSerialization_Obj.ReadFromXML_DPNE(Of JobData4PostAction_cls)(ReadFromFile_DPNE_p, Nothing)
    End Function

End Class
