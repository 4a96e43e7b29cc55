' Five drop-down editors for a property grid, each following the same pattern. EditValue fetches
' the IWindowsFormsEditorService, fills a single-select ListBox and preselects the entry equal to
' the current value. It then shows the box with DropDownControl, which blocks until the drop-down
' closes, and the SelectedValueChanged handler closes it, so one click picks an entry. The editors
' differ only in the source of entries: the action list, the sub-actions of the instance's
' ActionPropertyGrid, the XmlFile_NE names of the shared current settings list, or the fixed pairs
' ON/OFF and True/False.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System

Namespace SubActions
Public Class Actions_TypeEditor_cls
    Inherits UITypeEditor

    ''' <summary>
    ''' Kept in a field because the SelectedValueChanged handler needs it to close the drop-down;
    ''' each EditValue call replaces it.
    ''' </summary>
    Private _editorService As IWindowsFormsEditorService

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function


    Public Overrides Function EditValue(context As ITypeDescriptorContext, _
     provider As IServiceProvider, _
     value As Object) As Object

        _editorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        '------ Get Action Selector List ---
        Dim ActionListBox As New ListBox()
        ActionListBox.SelectionMode = SelectionMode.One
        AddHandler ActionListBox.SelectedValueChanged, AddressOf OnListBoxSelectedValueChanged

        ' Entries are whatever GetActions returns for
        ' SubActionSettings_cls.BinPublic_ClientServer_DP, and the list box shows each item's
        ' ToString.
        Dim ActionList = SubActionSettingsFactory_cls.GetActions(SubActionSettings_cls.BinPublic_ClientServer_DP)

        For Each Action In ActionList
            Dim ItemIndex = ActionListBox.Items.Add(Action)
            ' Preselection relies on the item's Equals against the current value; with no match
            ' nothing is selected.
            If Action.Equals(value) Then
                ActionListBox.SelectedIndex = ItemIndex
            End If
        Next

        ' Blocks until the drop-down is closed, either by a click in the list or by the user
        ' leaving it.
        _editorService.DropDownControl(ActionListBox)

        ' With nothing selected, for example an empty list or a dismissed drop-down with no
        ' preselection, the property keeps its old value; otherwise the chosen item object itself
        ' is returned.
        If ActionListBox.SelectedItem Is Nothing Then
            Return value
        End If
        Return ActionListBox.SelectedItem

    End Function

    'Displays the UI value of the item selected in the ListBox.
    Private Sub OnListBoxSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Closing here ends the DropDownControl wait in EditValue, which then reads SelectedItem.
        _editorService.CloseDropDown()
    End Sub

End Class

'''------------------------------------------------------------------------------------------------------------------
''' <summary>
''' Returns the sub actions of the current ActionPropertyGrid action
''' </summary>
'''------------------------------------------------------------------------------------------------------------------
Public Class SubActions_TypeEditor_cls
    Inherits UITypeEditor

    Private _editorService As IWindowsFormsEditorService

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object

        _editorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        '------ Get Action Selector List ---
        Dim SubActionsListBox As New ListBox()
        SubActionsListBox.SelectionMode = SelectionMode.One
        AddHandler SubActionsListBox.SelectedValueChanged, AddressOf OnListBoxSelectedValueChanged

        ' context.Instance must be a SubActionSettings_cls, so this editor only works on that
        ' class's properties; any other instance makes CType throw.
        Dim MySubActionSettings = CType(context.Instance, SubActionSettings_cls)
        ' With no ActionPropertyGrid the list stays empty, the user sees an empty drop-down and
        ' value comes back unchanged.
        If Not String.IsNullOrEmpty(MySubActionSettings.ActionPropertyGrid) Then

            ' Sub-actions are looked up for the ActionPropertyGrid value and the same
            ' BinPublic_ClientServer_DP used by the action editor.
            Dim SubActionsList = SubActionSettingsFactory_cls.GetSubactions(MySubActionSettings.ActionPropertyGrid, SubActionSettings_cls.BinPublic_ClientServer_DP)

            For Each SubAction In SubActionsList
                Dim ItemIndex = SubActionsListBox.Items.Add(SubAction)
                If SubAction.Equals(value) Then
                    SubActionsListBox.SelectedIndex = ItemIndex
                End If
            Next

        End If

        _editorService.DropDownControl(SubActionsListBox)

        If SubActionsListBox.SelectedItem Is Nothing Then
            Return value
        End If
        Return SubActionsListBox.SelectedItem

    End Function

    'Displays the UI value of the item selected in the ListBox.
    Private Sub OnListBoxSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        _editorService.CloseDropDown()
    End Sub

End Class

Public Class SubActionXML_Selector_cls
    Inherits UITypeEditor

    Private _editorService As IWindowsFormsEditorService

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object

        _editorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        '------ Get Action Selector List ---
        Dim SubActionsListBox As New ListBox()
        SubActionsListBox.SelectionMode = SelectionMode.One
        AddHandler SubActionsListBox.SelectedValueChanged, AddressOf OnListBoxSelectedValueChanged

        ' SubActionSettingsListCurrent is shared state on SubActionSettings_cls; while it is
        ' Nothing the drop-down is empty and value is kept.
        If SubActionSettings_cls.SubActionSettingsListCurrent IsNot Nothing Then
            For Each ActionSetting In SubActionSettings_cls.SubActionSettingsListCurrent
                ' Items are the XmlFile_NE strings, so the property receives a file name string,
                ' not a settings object.
                Dim ItemIndex = SubActionsListBox.Items.Add(ActionSetting.XmlFile_NE)
                If ActionSetting.XmlFile_NE.Equals(value) Then
                    SubActionsListBox.SelectedIndex = ItemIndex
                End If
            Next


        End If
        _editorService.DropDownControl(SubActionsListBox)

        If SubActionsListBox.SelectedItem Is Nothing Then
            Return value
        End If
        Return SubActionsListBox.SelectedItem

    End Function

    'Displays the UI value of the item selected in the ListBox.
    Private Sub OnListBoxSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Same close-on-select as the other editors, ending the DropDownControl wait.
        _editorService.CloseDropDown()
    End Sub

End Class

Public Class ON_OFF_Selector_cls
    Inherits UITypeEditor

    Private _editorService As IWindowsFormsEditorService

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object

        _editorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        '------ Get Action Selector List ---
        Dim ActionListBox As New ListBox()
        ActionListBox.SelectionMode = SelectionMode.One
        AddHandler ActionListBox.SelectedValueChanged, AddressOf OnListBoxSelectedValueChanged

        ' Fixed choices, so the property receives the string "ON" or "OFF".
        Dim ActionList As New List(Of String)
        ActionList.Add("ON")
        ActionList.Add("OFF")

        For Each Action In ActionList
            Dim ItemIndex = ActionListBox.Items.Add(Action)
            ' String.Equals is ordinal and case-sensitive and needs a String argument, so a
            ' current value of "on" preselects nothing.
            If Action.Equals(value) Then
                ActionListBox.SelectedIndex = ItemIndex
            End If
        Next

        _editorService.DropDownControl(ActionListBox)

        If ActionListBox.SelectedItem Is Nothing Then
            Return value
        End If
        Return ActionListBox.SelectedItem

    End Function

    'Displays the UI value of the item selected in the ListBox.
    Private Sub OnListBoxSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        _editorService.CloseDropDown()
    End Sub



End Class

Public Class TRUE_FALSE_Selector_cls
    Inherits UITypeEditor

    Private _editorService As IWindowsFormsEditorService

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object

        _editorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        '------ Get Action Selector List ---
        Dim ActionListBox As New ListBox()
        ActionListBox.SelectionMode = SelectionMode.One
        AddHandler ActionListBox.SelectedValueChanged, AddressOf OnListBoxSelectedValueChanged

        ' Choices are strings, so the result is "True" or "False" as text, not a Boolean.
        Dim ActionList As New List(Of String)
        ActionList.Add("True")
        ActionList.Add("False")

        For Each Action In ActionList
            Dim ItemIndex = ActionListBox.Items.Add(Action)
            ' Only a String value "True" or "False" in this exact case preselects; a Boolean True
            ' is not equal to the string "True" under String.Equals.
            If Action.Equals(value) Then
                ActionListBox.SelectedIndex = ItemIndex
            End If
        Next

        _editorService.DropDownControl(ActionListBox)

        If ActionListBox.SelectedItem Is Nothing Then
            Return value
        End If
        Return ActionListBox.SelectedItem

    End Function

    'Displays the UI value of the item selected in the ListBox.
    Private Sub OnListBoxSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        _editorService.CloseDropDown()
    End Sub

End Class

End Namespace
