' Stand-in for the maker's library JobManagerResultSections: written from 002's callers.

Namespace JobManagerResultSections

    ''' <summary>
    ''' A group of result sections under a key. Public parameterless constructors and read/write
    ''' properties keep it usable by XmlSerializer.
    ''' </summary>
    <Serializable()>
    Public Class ResultSecs_cls

        Public Property Key As String
        Public Property Id As String
        Public Property ResultSec_Objs As New List(Of ResultSec_cls)

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String, ByVal id As String)
            Me.Key = key
            Me.Id = id
        End Sub

        ''' <summary>
        ''' The section of this group with the key of sec, or Nothing.
        ''' </summary>
        Public Function ResSecGet(ByVal sec As ResultSec_cls) As ResultSec_cls
            For Each s As ResultSec_cls In ResultSec_Objs
                If s.Key = sec.Key Then Return s
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' One result section, identified by its key.
    ''' </summary>
    <Serializable()>
    Public Class ResultSec_cls

        Public Property Key As String

        ''' <summary>
        ''' A new section with the same key. A section holds no results here, so copyResults has
        ''' nothing to copy.
        ''' </summary>
        Public Function Clone(ByVal copyResults As Boolean) As ResultSec_cls
            Return New ResultSec_cls With {.Key = Me.Key}
        End Function

    End Class

End Namespace
