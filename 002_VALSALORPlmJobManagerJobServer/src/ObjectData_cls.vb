Option Compare Text

Imports System.Xml.Serialization

''' <summary>
''' One object of a job: its names, file-system data, IR and process data. It is the value type of
''' ObjectDataSet_cls and is written to the job XML with JobDataObjectsPackage_cls, so it has a
''' public parameterless constructor and public read/write properties. Values derived from the
''' stored ones are XmlIgnore.
''' </summary>
<Serializable()>
Public Class ObjectData_cls
    Implements IEquatable(Of ObjectData_cls)

    ''' <summary>
    ''' Strings start as "", the table id as Nothing, and the two sub-objects exist, so callers can
    ''' use them right after New. The XML reader runs this constructor too.
    ''' </summary>
    Public Sub New()
        Objects_tbl_ID = Nothing
        ObjectFromSiteID = ""
        ObjectPuid = ""
        ObjectCliName = ""
        ObjectClass = ""
        ObjectFs_DPNE = ""
        ObjectFs_NE = ""
        ObjectFs_Vol = ""
        ObjectProcStateColStatusCur = ""
        ObjectIr = New ObjectIr_cls
        ProcessData_Obj = New ProcessData_cls
    End Sub

#Region "properties"
    ''' <summary>
    ''' Id of the object's row in the Objects table. Nothing when the object has no row, so its
    ''' ToString is then "" and ObjectDataUniqueIdentifier_cls falls back to ObjectCliName.
    ''' </summary>
    Public Property Objects_tbl_ID As Guid?

    ''' <summary>
    ''' siteid value of the master TC site
    ''' </summary>
    Public Property ObjectFromSiteID As String

    Public Property ObjectPuid As String

    ''' <summary>
    ''' CLI name, e.g. @DB/Item/Rev/type/id or @FS/... for native files.
    ''' </summary>
    Public Property ObjectCliName As String

    ''' <summary>
    ''' Name of an ObjectClass_enum member (I, IR, DS, Nativ), kept as text.
    ''' </summary>
    Public Property ObjectClass As String

    ''' <summary>
    ''' Full path of the object's file.
    ''' </summary>
    Public Property ObjectFs_DPNE As String
    ''' <summary>
    ''' File name with extension.
    ''' </summary>
    Public Property ObjectFs_NE As String
    ''' <summary>
    ''' Volume id of the file (see VolMap_cls).
    ''' </summary>
    Public Property ObjectFs_Vol As String

    ''' <summary>
    ''' Current value of the object's process state column.
    ''' </summary>
    Public Property ObjectProcStateColStatusCur As String

    Public Property ObjectIr As ObjectIr_cls

    Public Property ProcessData_Obj As ProcessData_cls

    ''' <summary>
    ''' ObjectCliName parsed on each read. A name that does not parse gives the fresh instance
    ''' TryParse hands back.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property ObjectCliNameParse_Obj As ObjectCliName_cls
        Get
            Dim ObjectCliName_Obj_l As ObjectCliName_cls = Nothing
            ObjectCliName_cls.TryParse(ObjectCliName, ObjectCliName_Obj_l)
            Return ObjectCliName_Obj_l
        End Get
    End Property

    ''' <summary>
    ''' Integration type read from ObjectCliName: @DB gives TC, @FS/ gives NATIV, anything else
    ''' FromObject.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property IsIntegrationType As IntegrationType_enum
        Get
            Return MyAppl_Standards.ObjectData.Prop.IsIntegrationType(ObjectCliName)
        End Get
    End Property
#End Region

#Region "IEquatable und GetHashcode"

    ''' <summary>
    ''' Compares every stored property, the strings with String.Equals, which is case-sensitive
    ''' regardless of Option Compare Text.
    ''' </summary>
    Public Overloads Function Equals(other As ObjectData_cls) As Boolean Implements IEquatable(Of ObjectData_cls).Equals
        If ReferenceEquals(Nothing, other) Then Return False
        If ReferenceEquals(Me, other) Then Return True
        Return Object.Equals(other.Objects_tbl_ID, Objects_tbl_ID) AndAlso
               Object.Equals(other.ObjectFromSiteID, ObjectFromSiteID) AndAlso
               Object.Equals(other.ObjectPuid, ObjectPuid) AndAlso
               Object.Equals(other.ObjectCliName, ObjectCliName) AndAlso
               Object.Equals(other.ObjectClass, ObjectClass) AndAlso
               Object.Equals(other.ObjectFs_DPNE, ObjectFs_DPNE) AndAlso
               Object.Equals(other.ObjectFs_NE, ObjectFs_NE) AndAlso
               Object.Equals(other.ObjectFs_Vol, ObjectFs_Vol) AndAlso
               Object.Equals(other.ObjectProcStateColStatusCur, ObjectProcStateColStatusCur) AndAlso
               Object.Equals(other.ObjectIr, ObjectIr) AndAlso
               Object.Equals(other.ProcessData_Obj, ProcessData_Obj)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then Return False
        If ReferenceEquals(Me, obj) Then Return True
        If Not Object.Equals(obj.GetType, GetType(ObjectData_cls)) Then Return False
        Return Equals(DirectCast(obj, ObjectData_cls))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim result As Int64 = 0
        AddHashCode(Objects_tbl_ID, result)
        AddHashCode(ObjectFromSiteID, result)
        AddHashCode(ObjectPuid, result)
        AddHashCode(ObjectCliName, result)
        AddHashCode(ObjectClass, result)
        AddHashCode(ObjectFs_DPNE, result)
        AddHashCode(ObjectFs_NE, result)
        AddHashCode(ObjectFs_Vol, result)
        AddHashCode(ObjectProcStateColStatusCur, result)
        AddHashCode(ObjectIr, result)
        AddHashCode(ProcessData_Obj, result)
        Return CInt(result And &H7FFFFFFFL)
    End Function

    Private Shared Sub AddHashCode(ofObject As Object, ByRef toHashCode As Int64)
        If ofObject Is Nothing Then Exit Sub
        toHashCode = ((toHashCode * 397) Xor ofObject.GetHashCode) And &HFFFFFFFFL
    End Sub

#End Region

End Class

''' <summary>
''' The IR an object belongs to, as the job XML carries it.
''' </summary>
<Serializable()>
Public Class ObjectIr_cls
    Implements IEquatable(Of ObjectIr_cls)

    Public Sub New()
        ir_ObjectId = ""
    End Sub

    ''' <summary>
    ''' Object id of the IR; the part before the first "/" is the item id.
    ''' </summary>
    Public Property ir_ObjectId As String

    Public Overloads Function Equals(other As ObjectIr_cls) As Boolean Implements IEquatable(Of ObjectIr_cls).Equals
        If ReferenceEquals(Nothing, other) Then Return False
        If ReferenceEquals(Me, other) Then Return True
        Return Object.Equals(other.ir_ObjectId, ir_ObjectId)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then Return False
        If ReferenceEquals(Me, obj) Then Return True
        If Not Object.Equals(obj.GetType, GetType(ObjectIr_cls)) Then Return False
        Return Equals(DirectCast(obj, ObjectIr_cls))
    End Function

    Public Overrides Function GetHashCode() As Integer
        If ir_ObjectId Is Nothing Then Return 0
        Return ir_ObjectId.GetHashCode And &H7FFFFFFF
    End Function

End Class
