Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports JFCollectionEditor
Imports System.Drawing.Design
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid

''' <summary>
''' define the UITypeEditor for editing the mail server configurations list 
''' </summary>
''' <remarks></remarks>
Public Class JobManagerMailServerConfigsEditor_cls
  Inherits UITypeEditor
  Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
    Dim mySelection As New List(Of VALSALOR.PlmJobManager.JobServer.MailServerConfig_cls)

    ' The dialog edits a clone, so pressing Cancel leaves the caller's list and its items
    ' untouched.
    Dim myUserInputs As List(Of VALSALOR.PlmJobManager.JobServer.MailServerConfig_cls) = JF_Tools.CloneObject(value)

    ' ".xml" and the editor key are passed through to JFCollectionEditorForm unchanged.
    Dim myEditor = New JFCollectionEditorForm(myUserInputs, ".xml", Nothing, "", "JobManager Mail Server Configs Editor", "JobManagerMailServerConfigsEditor")

    If myEditor.ShowDialog = DialogResult.OK Then
      Dim myEditorValue = myEditor.ValueGet
      ' The result goes into a new list, so on OK the grid gets a different reference than the
      ' one it passed in.
      mySelection.AddRange(myEditorValue)
    Else
      ' On Cancel the original object is handed back, so nothing counts as changed.
      mySelection = value
    End If

    ' The dialog is disposed only after ValueGet has been read.
    myEditor.Dispose()

    ' The base UITypeEditor.EditValue returns the value it is given, so this returns
    ' mySelection.
    Return MyBase.EditValue(context, provider, mySelection)
  End Function

  Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
    ' Modal style makes the grid show an ellipsis button that opens the dialog.
    Return UITypeEditorEditStyle.Modal
  End Function
End Class

''' <summary>
''' Defines the available mail server configurations for the JobManager
''' </summary>
''' <remarks></remarks>
<Serializable(), TypeConverter(GetType(VALSALOR.Tools.OrderedPropertyGrid.PropertySorter))>
Public Class JobManagerMailServerConfigs_cls


#Region "Category 01: MailServer Configs"

  Private Const Category01_MailServerConfigs As String = "Mail Server Configurations"

  ''' <summary>
  ''' list of availbe mail server configurations, i.e. SMTP, IMAP (not implemented yet) or MAPI (not implemented yet)
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <DisplayName(Category01_MailServerConfigs),
  Description("Define Mail Servers for sending out EMails from JobManager"),
  Category(Category01_MailServerConfigs),
  Editor(GetType(JobManagerMailServerConfigsEditor_cls), GetType(UITypeEditor))>
  Public Property MailServerConfigs As New List(Of MailServerConfig_cls)

  ''' <summary>
  ''' returns the amount of available mail servers
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function ToString() As String
    ' For example, "2 mail server configurations defined". The result is "0 ..." when the list
    ' is empty.
    Return $"{MailServerConfigs.Count} mail server configurations defined"
  End Function

#End Region 'Category 01: MailServer Configs

End Class
