' Lets a user pick a value from a drop-down list of strings in a property grid. EditValue gets the
' editor service, fills a borderless list box from the shared JobManagerMailConfigs list and shows
' it as a drop-down. Selecting an item closes the drop-down through the selection handler, which
' uses the service kept in the EditorService field. The chosen text is returned, or the incoming
' value if nothing was picked.
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Drawing2D
Imports VALSALOR.PlmJobManager.JobManager


Public Class JobManagerMailConfigsEditor_cls
    Inherits UITypeEditor

    Private EditorService As IWindowsFormsEditorService

    ''' <summary>
    ''' Shared by every editor instance and must be filled before editing; if it is empty, the
    ''' drop-down is empty and the value is kept.
    ''' </summary>
    Public Shared JobManagerMailConfigs As New List(Of String)
    Public Sub New()

    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        EditorService = provider.GetService(GetType(IWindowsFormsEditorService))

        ' Without the editor service no drop-down can be shown, so the value passes through
        ' unchanged.
        If EditorService Is Nothing Then
            Return value
        End If

        Dim listBox As New ListBox()
        listBox.BorderStyle = BorderStyle.None
        AddHandler listBox.SelectedIndexChanged, AddressOf Listbox_ItemSelected

        listBox.Items.AddRange(JobManagerMailConfigs.ToArray())
        ' DropDownControl blocks until the drop-down closes, so SelectedItem is read only
        ' afterwards.
        EditorService.DropDownControl(listBox)

        Dim val As String
        If listBox.SelectedItem Is Nothing Then
            val = CStr(value)
        Else
            val = listBox.SelectedItem.ToString()
        End If

        listBox.Dispose()

        Return val
    End Function

    Private Sub Listbox_ItemSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EditorService.CloseDropDown()
    End Sub
End Class
