''' <summary>
''' One reference from a SolidEdge assembly to a child file, as SolidEdge_cls.AddReference records
''' it.
''' </summary>
Public Class SolidEdgeReference_cls

    Public Sub New(ParentObjects_tbl_ID_p As Guid?, ParentFile_DPNE_p As String, ChildFile_DPNE_p As String, NatureLink_p As SENatureLinkEnum)
        ParentObjects_tbl_ID = ParentObjects_tbl_ID_p
        ParentFile_DPNE = ParentFile_DPNE_p
        ChildFile_DPNE = ChildFile_DPNE_p
        NatureLink = NatureLink_p
    End Sub

    ''' <summary>
    ''' Objects table id of the assembly (ObjectData_cls.Objects_tbl_ID).
    ''' </summary>
    Public ReadOnly Property ParentObjects_tbl_ID As Guid?
    Public ReadOnly Property ParentFile_DPNE As String
    Public ReadOnly Property ChildFile_DPNE As String
    Public ReadOnly Property NatureLink As SENatureLinkEnum

End Class
