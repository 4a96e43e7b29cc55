''' <summary>
''' Serializable holder for a key, a note and an XML text, each reset to an empty string when
''' created.
''' </summary>
<Serializable()> _
Public Class GlobalConfig_cls
    Public Property ClassKey As String
    Public Property Note As String
    Public Property ConfigXML As String

    Sub New()
        ResetToDefaultValues()
    End Sub

    Sub ResetToDefaultValues()
        ClassKey = ""
        Note = ""
        ConfigXML = ""
    End Sub
End Class
