' A property grid drop-down editor that lists every public property of the type held in
' PropertyGitterVar_Selector_cls.ObjectType as a #Name# token and appends the picked token to the
' current value. GetEditStyle and EditValue both depend on that shared type: when it is Nothing,
' the grid offers no drop-down and the value comes back unchanged. Choosing a list entry raises
' SelectedValueChanged, whose handler closes the drop-down so that DropDownControl returns and the
' pick can be read.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class PropertyGitterVar_Append_cls
    Inherits UITypeEditor

    Private _editorService As IWindowsFormsEditorService
    Public Shared Property ObjectType As Type = Nothing

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
        If PropertyGitterVar_Selector_cls.ObjectType Is Nothing Then
            GetEditStyle = UITypeEditorEditStyle.None
        Else
            GetEditStyle = UITypeEditorEditStyle.DropDown
        End If
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        ' The service is kept in a field because the selection handler needs it to close the
        ' drop-down.
        _editorService = provider.GetService(GetType(IWindowsFormsEditorService))

        If PropertyGitterVar_Selector_cls.ObjectType Is Nothing Then
            Return value
        Else
            Try
                Dim ListBoxControl As New ListBox()
                Dim newSelectionIndex As Integer
                ListBoxControl.SelectionMode = SelectionMode.One
                AddHandler ListBoxControl.SelectedValueChanged, AddressOf OnListBoxSelectedValueChanged

                For Each PropertyItem As System.Reflection.PropertyInfo In PropertyGitterVar_Selector_cls.ObjectType.GetProperties
                    Try
                        Dim token As String = String.Format("#{0}#",
                                                          PropertyItem.Name)
                        newSelectionIndex = ListBoxControl.Items.Add(token)
                        ' A token equal to the current value is preselected, and the check after
                        ' the drop-down treats that same token as no pick.
                        If token.Equals(value) Then
                            ListBoxControl.SelectedIndex = newSelectionIndex
                        End If
                    Catch ex As Exception

                    End Try
                Next

                ' Blocks until the drop-down closes, either through a selection or because the
                ' user dismisses it.
                _editorService.DropDownControl(ListBoxControl)
                Dim picked As Object = ListBoxControl.SelectedItem
                ListBoxControl.Dispose()
                ' The preselected token, still selected when the drop-down closes, is no pick.
                If picked Is Nothing OrElse picked.Equals(value) Then
                    Return value
                Else
                    ' Concatenates under late binding: a value of "A" and a pick of "#Size#" give
                    ' "A#Size#".
                    Return value + picked
                End If

            Catch ex As Exception
                ' Any failure while building or showing the list returns the value unchanged.
                Return value
            End Try
        End If
    End Function

    Private Sub OnListBoxSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        _editorService.CloseDropDown()
    End Sub
End Class
