' Edits a custom-variables property from a property grid in a modal collection-editor dialog.
' EditValue clones the incoming value, lets the dialog edit the clone's Variables, and on OK
' builds a fresh object from the dialog's result; on Cancel it returns the original value.
Imports System.Windows.Forms
Imports JFCollectionEditor


Public Class CustomVariablesEditor
    Inherits Drawing.Design.UITypeEditor

#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
    ''' <exclude />
#Disable Warning BC42331 ' Die XML-Kommentarsyntax ist für die Visual Basic-Sprache ungültig
    Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object


        Dim ctv_Real_lv As New CustomVariables_cls

        ' Editing a clone keeps changes that are cancelled from reaching the caller's object.
        Dim ctv_Temp_lv As CustomVariables_cls = CType(VALSALOR.Tools.JF_Tools.CloneObject(value), CustomVariables_cls)

        Dim ce_lv As New JFCollectionEditorForm

        ce_lv.JFCollectionEditorInitialize(Of CustomVariable_cls)(ctv_Temp_lv.Variables, ".xml", Nothing, "", True, True, False)

        ce_lv.Text = "Setup - Custom Variables"

        If ce_lv.ShowDialog = DialogResult.OK Then

            Dim lo_lv As Object = ce_lv.ValueGet()

            ' The new object holds only what the dialog returned, so removed entries are gone
            ' rather than merged with the old list.
            ctv_Real_lv.Variables.AddRange(DirectCast(lo_lv, IEnumerable(Of CustomVariable_cls)))

            'return the value to the property grid

        Else
            ctv_Real_lv = DirectCast(value, CustomVariables_cls)
        End If

        ce_lv.Dispose()

        ' The base UITypeEditor returns the value passed in, so this yields ctv_Real_lv.
        Return MyBase.EditValue(context, provider, ctv_Real_lv)

    End Function

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        'NOTES: MODAL IS "DIALOG MODAL"
        Return Drawing.Design.UITypeEditorEditStyle.Modal
    End Function

End Class
