' Script text plus a parameter string, shown by its script and edited in property grids through
' GenericScriptEditor.
Imports System.ComponentModel
Imports System.Drawing.Design

<Serializable()>
<Editor(GetType(GenericScriptEditor), GetType(UITypeEditor))>
Public Class GenericScript_Def
    Public Property Script As String
    Public Property Params As String
    Public Overrides Function ToString() As String
        Return Script
    End Function
End Class
