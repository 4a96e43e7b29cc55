' Opens a modal collection editor on the JobControlActivStatus_cls list behind a property-grid
' entry. It hands back either the edited rows or the original object.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System

Public Class JobControlActivStatusEditor
    Inherits UITypeEditor

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object

        'create new List
        Dim newDataList = New List(Of JobControlActivStatus_cls)
        Dim oldDataList As List(Of JobControlActivStatus_cls)
        ' The dialog is initialized with the CloneObject result rather than with value itself.
        oldDataList = VALSALOR.Tools.JF_Tools.CloneObject(value)

        'create Editor and Initialize with List
        Dim MyEdit = New JFCollectionEditor.JFCollectionEditorForm
        MyEdit.JFCollectionEditorInitialize(Of JobControlActivStatus_cls)(oldDataList, ".xml", Nothing, "", True, True, False)

        'Show the Editor and wait for changes
        Dim myResult = MyEdit.ShowDialog

        'Check for changes
        If myResult = DialogResult.OK Then
            Dim LocalResult = MyEdit.ValueGet
            newDataList.AddRange(LocalResult)
        Else
            ' On Cancel or close, the caller gets back the same object it passed in.
            newDataList = value
        End If

        'cleanup
        MyEdit.Dispose()

        ' UITypeEditor's base EditValue returns its value argument unchanged, so this returns
        ' newDataList: a new list filled from ValueGet on OK, otherwise the original value.
        Return MyBase.EditValue(context, provider, newDataList)

    End Function

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

End Class
