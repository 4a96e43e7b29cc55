''' <summary>
''' Item and revision of a SolidEdge document, from which SolidEdge_cls builds the dataset names.
''' </summary>
Public Class SolidEdge_IR_Properties_cls

    Public Sub New()
        ItemIDWithPrefix = ""
        RevID = ""
    End Sub

    ''' <summary>
    ''' TC Item-ID including its prefix, e.g. "X-100".
    ''' </summary>
    Public Property ItemIDWithPrefix As String

    ''' <summary>
    ''' TC Rev-ID, e.g. "A".
    ''' </summary>
    Public Property RevID As String

End Class
