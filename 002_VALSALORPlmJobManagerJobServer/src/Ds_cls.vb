' Defines a dataset record (DS_cls) and two containers for it. DsCollection_cls wraps a private
' list, enumerates it and finds a record by its Ir.ir_puid. DsList_cls is a List subclass that
' reads and writes itself as XML through the Tools serialization helper. Option Compare Text makes
' every string "=" in this file case-insensitive, so GetByDsId treats "abc" and "ABC" as the same
' ID.
Option Compare Text

<Serializable()>
Public Class DsCollection_cls
    Implements IEnumerable(Of DS_cls)

#Region "Methods - Implementation of IEnumerator(Of DS_cls)"

    Private dsList_obj As New List(Of DS_cls)

    ''' <summary>
    ''' Returns the internal list itself rather than a copy, so changes made through it show up in
    ''' the collection.
    ''' </summary>
    Public Function GetAll() As IEnumerable(Of DS_cls)
        Return dsList_obj
    End Function

    Public Sub AddDs(ByVal ds_p As DS_cls)
        dsList_obj.Add(ds_p)
    End Sub

    ''' <summary>
    ''' Linear scan that returns the first record whose ID matches, ignoring case, and returns
    ''' Nothing if none does; duplicate IDs are allowed, and later ones are never returned.
    ''' </summary>
    Public Function GetByDsId(ByVal dsId As String) As DS_cls
        For Each ds As DS_cls In dsList_obj
            If ds.Ir.ir_puid = dsId Then
                Return ds
            End If
        Next
        Return Nothing
    End Function

    Public Sub AddDsCollection(ByVal DsCollection_p As IEnumerable(Of DS_cls))
        ' List.AddRange throws ArgumentNullException when given Nothing and keeps the source
        ' order.
        dsList_obj.AddRange(DsCollection_p)
    End Sub

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of DS_cls) Implements System.Collections.Generic.IEnumerable(Of DS_cls).GetEnumerator
        Return dsList_obj.GetEnumerator
    End Function

    ''' <summary>
    ''' The non-generic enumerator required by IEnumerable hands out the same list enumerator as the
    ''' generic one.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return dsList_obj.GetEnumerator
    End Function

#End Region 'Methods - Implementation of IEnumerator(Of DS_cls)
End Class

<Serializable()>
Public Class DsList_cls
    Inherits List(Of DS_cls)

    Public Shared Function Deserialize(ByVal fileXml As String) As DsList_cls
        ' The helper is called with the path text and Nothing as its second argument; the result
        ' is returned as is.
        Return New Tools.JF_ObjectSerialization_cls().ReadFromXML_DPNE(Of DsList_cls)(fileXml, Nothing)
    End Function

    Public Sub Serialize(ByVal fileXml As String)
        Call New Tools.JF_ObjectSerialization_cls().WriteToXML_DPNE(Me, fileXml, Nothing)
    End Sub
End Class

<Serializable()>
Public Class DS_cls

#Region "Properties"

    ''' <summary>
    ''' Each record gets its own Ir_cls, and field initializers run before the constructor body, so
    ''' ResetToDefaultData always has an Ir to reset.
    ''' </summary>
    Private Ir_lp As New Ir_cls
    Private DatasetName_lp As String
    Private DatasetCLIName_lp As String
    Private DatasetObjectType_lp As String

    Public Sub New()
        ' Resetting here starts every name string as "" rather than Nothing.
        ResetToDefaultData()
    End Sub

    Public Sub ResetToDefaultData()
        Ir.ResetToDefaultData()
        DatasetName = ""
        DatasetCliName = ""
        DatasetObjectType = ""
    End Sub

    Public Property Ir() As Ir_cls
        Get
            Return Ir_lp
        End Get
        Set(ByVal value As Ir_cls)
            Ir_lp = value
        End Set
    End Property

    Public Property DatasetName() As String
        Get
            Return DatasetName_lp
        End Get
        Set(ByVal value As String)
            DatasetName_lp = value
        End Set
    End Property

    Public Property DatasetCliName() As String
        Get
            Return DatasetCLIName_lp
        End Get
        Set(ByVal value As String)
            DatasetCLIName_lp = value
        End Set
    End Property

    Public Property DatasetObjectType() As String
        Get
            Return DatasetObjectType_lp
        End Get
        Set(ByVal value As String)
            DatasetObjectType_lp = value
        End Set
    End Property

    Public ReadOnly Property ObjectFromSite_DataSetCliName_fullname As String
        Get
            ' Joins the site ID and the CLI name around ":Cli:"; for example, "S1" and "X" give
            ' "S1:Cli:X". If Ir was replaced with Nothing, this throws.
            Return Ir.ObjectFromSiteID & ":Cli:" & DatasetCliName
        End Get
    End Property
#End Region 'Properties

End Class
