' Lets a property grid edit a GenericScript_Def in a modal dialog. The form comes from a shared
' factory delegate and edits the object in place. After the dialog closes, that object is returned
' and an optional save callback runs.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Public Class GenericScriptEditor
    Inherits UITypeEditor
    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    ''' <summary>
    ''' EditValue invokes this without a null check, so it must be assigned before any edit starts.
    ''' </summary>
    Public Shared Property EditForm_Get_Delegate As Func(Of GenericScript_Def, Form)

    Public Shared Property SaveProperties_Delegate As Action


    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object

        Dim editorService = TryCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        Dim scriptDef = TryCast(value, GenericScript_Def)
        If scriptDef Is Nothing Then
            scriptDef = New GenericScript_Def
        End If
        If editorService IsNot Nothing Then

            Using frm = EditForm_Get_Delegate.Invoke(scriptDef)
                editorService.ShowDialog(frm)
                ' The result is the edited object whatever the dialog returns; a
                ' non-GenericScript_Def value is replaced by a fresh default instance.
                value = scriptDef
                SaveProperties_Delegate?.Invoke()
            End Using
        End If
        Return value
    End Function


End Class
