''' <summary>
''' A JobManager activ status rule as the database lists it. JobMgrActivStatusSelector shows the
''' rules as items of a check list and keeps the ids of the checked ones.
''' </summary>
<Serializable()>
Public Class JobMgrActivStatusRule_cls

    Public Sub New()
        JobMgrTblId = ""
    End Sub

    ''' <summary>
    ''' Primary key of the rule in the database.
    ''' </summary>
    Public Property JobMgrTblId As String

    ''' <summary>
    ''' The check list shows this text for the rule.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return JobMgrTblId
    End Function

End Class
