' Shows a drop-down picker for object types in a property grid. It is configured through two
' shared fields, which all editor instances and properties using it share. Each edit passes the
' site getter to the selection component and reloads the types for that site. It then shows the
' component filled from the current value and returns the component's text once the drop-down
' closes.
Imports System.Drawing.Design
Imports VALSALOR.PlmJobManager.JobServer.ClientCommunication
Imports System.Windows.Forms.Design
Imports VALSALOR.Tools

''' <summary>
''' Drop-down editor. objectTypeSelection and CurrentSiteIdGetter must be set beforehand. A value
''' that is Nothing is shown as empty text.
''' </summary>
Public Class ObjectTypeSelectionEditor_cls
    Inherits UITypeEditor

#Region "Variables"
    Private _editorService As IWindowsFormsEditorService
    Public Shared objectTypeSelection As IObjectsTypeSelection

#End Region

    Public Shared CurrentSiteIdGetter As Func(Of String)

#Region "Methods"
    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        _editorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        objectTypeSelection.SiteIdGetter_Set(CurrentSiteIdGetter)
        objectTypeSelection.LoadOrUpdateObjectTypesForCurrentSite()
        ' DropDownControl blocks until the drop-down closes, so the text read next reflects the
        ' user's choice. Convert.ToString turns Nothing into "".
        _editorService.DropDownControl(objectTypeSelection.GridDisplayComponent_Get(Convert.ToString(value)))
        Return objectTypeSelection.ComponentText_Get()

    End Function

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
        ' Tells the grid to show a drop-down arrow, which is what makes the grid call EditValue.
        Return UITypeEditorEditStyle.DropDown
    End Function

#End Region

End Class

#Region "Dependants"
''' <summary>
''' Holds comparison options for site data sync. LastSaveDateChk starts as True through
''' ResetToDefaultValue, and the other flag keeps the Boolean default of False.
''' </summary>
Public Class SyncSiteData_CompCondi_cls

#Region "properties"
    Public Property LastSaveDateChk As Boolean
#End Region

#Region "methods"
    Public Sub New()
        ResetToDefaultValue()
    End Sub

    Public Sub ResetToDefaultValue()
        LastSaveDateChk = True
    End Sub

    Public Property addNewRenamedToDeleteDataOnlyOnSync As Boolean

#End Region

End Class

#End Region
