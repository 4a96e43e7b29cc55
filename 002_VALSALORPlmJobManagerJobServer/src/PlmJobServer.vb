''' <summary>
''' Editor on JobControlTmrFkt for selecting a JobMgrActivStatusRule
''' </summary>
Public Class JobMgrActivStatusEditor
	Inherits System.Drawing.Design.UITypeEditor

	''' <summary>
	''' Works on a clone of the incoming list, so the dialog can be left with Cancel without
	''' changing the property. Only OK yields a new list.
	''' </summary>
	Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, _
																				provider As System.IServiceProvider, _
																				value As Object) As Object

		Dim lst_new As New List(Of VALSALOR.PlmJobManager.JobServer.JobMgrActivStatusRule_cls)

		' jederzeit mit Cancel verlassbar
		Dim lst_vor As List(Of VALSALOR.PlmJobManager.JobServer.JobMgrActivStatusRule_cls) = VALSALOR.Tools.JF_Tools.CloneObject(value)

		' The dialog receives the clone and never the original value, so edits made before a
		' Cancel stay out of the property.
		Dim dlg_coll As New JFCollectionEditor.JFCollectionEditorForm(lst_vor, ".xml", Nothing, _
																																	"", _
																																	"JobControl Activ Status Rules Editor", _
																																	"JobControlActivStatusRulesEditor")

		' Any result other than OK returns the original object unchanged, so the grid sees no
		' change.
		If dlg_coll.ShowDialog <> DialogResult.OK Then
			lst_new = value
		Else
			Dim dlg_Value = dlg_coll.ValueGet

			' ad 1 Add dialogResult to lst_new
			lst_new.AddRange(dlg_Value)
		End If
		' The dialog result is read above, before the form is disposed.
		dlg_coll.Dispose()

		' The base implementation returns the value it is given, so this returns lst_new.
		Return MyBase.EditValue(context, provider, lst_new)
	End Function

	Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
		Return System.Drawing.Design.UITypeEditorEditStyle.Modal
	End Function
End Class

''' <summary>
''' This is a selector for selecting JobMgrActivStatusRules with dialogs to edit the rules themself.
''' </summary>
Public Class JobMgrActivStatusSelector
	Inherits System.Drawing.Design.UITypeEditor

	' The _editorService is used to show and close the dropdown form
	Private _editorService As Windows.Forms.Design.IWindowsFormsEditorService

	' check icon to show in deeper dialog (dialog with listbox and edit buttons)
	Public Shared JobMgrActivStatusImage As Image

	' `JobMgrCheckRuleGetObjekt in JobControlTmrFkt, class JobControlTmrFkt, namespaece JobFkt 
	' get list of rules from database
	Public Shared JobMgrActivStatusRulesGetFromDB As Func(Of List(Of VALSALOR.PlmJobManager.JobServer.JobMgrActivStatusRule_cls))

	' `JobMgrActivStatusRulesEditX` in JobControlTmrFkt, class JobControlTmrFkt, namespaece JobFkt 
	' Event asking for current selected rules in the propertyGrid editor
	' (Event result ends in jobMgrActivStatusRulesCurrent_tblIds)
	Public Shared JobMgrActivStatusRulesEdit As Func(Of Boolean)

	' List of rules (their primary keys in the database) selected by the user
	Private Shared jobMgrActivStatusRulesCurrent_tblIds As New List(Of String)

	''' <summary>
	''' Managed Controls for the dropDown in the propertyGrid
	''' </summary>
	Private selectionControl As New Windows.Forms.Control
	Friend WithEvents editButton As New Windows.Forms.Button
	Private clb As New CheckedListBox

	Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
		Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
	End Function

	Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext,
																			provider As System.IServiceProvider,
																			value As Object) As Object

		' The selected ids and both delegates are Shared, so every instance of this selector
		' uses the same list and callbacks. The controls are fields, built once per editor
		' instance and reused on each call.
		_editorService = provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService))

		' The message to the selectionControl is passed via a its Tag 
		' Don't like this procedure but have not found a better way.

		' The list of selected rules passed as Tag to the next dialog 'rulesEditor'
		jobMgrActivStatusRulesCurrent_tblIds = New List(Of String)(CType(value, List(Of String)))
		selectionControl.Height = 250

		' this dropdown have been prepaerd one time and kept alive for multiple uses
		' if selectionControl is alway from same Type 
		' It is unknown what happens if multiple times same type of object will be edited in same time ?????

		selectionControl.Controls.Add(clb)
		' The list box is added first, so it sits in front of the z-order. WinForms docks in
		' reverse z-order, so the button takes the bottom edge and the list fills the rest.
		selectionControl.Controls.Add(editButton)
		editButton.Text = "JobMgr Activ Status Rules Edit"
		editButton.Dock = DockStyle.Bottom

		' reduce extra spaces of Button
		editButton.Padding = New Padding(0)
		editButton.Margin = New Padding(0)

		' place image left
		editButton.ImageAlign = ContentAlignment.MiddleLeft
		editButton.Image = JobMgrActivStatusImage
		' One click toggles the check box instead of first selecting the item.
		clb.CheckOnClick = True
		clb.Dock = DockStyle.Fill

		' ad 2 Selection of rules in Listbox
		' Add available activRules in listbox - selected items with selection
		CheckedListboxLoadItems()

		' Show ListBox of avalable Rules with check of select rules
		_editorService.DropDownControl(selectionControl)

		' result of listBox wiuth Select rules
		Dim result As New List(Of String)
		' DropDownControl returns only after the drop-down closes, so these are the user's
		' final checks. Items are rule objects, and only their ids go into the result.
		For Each rule As JobMgrActivStatusRule_cls In clb.CheckedItems
			result.Add(rule.JobMgrTblId)
		Next

		' Always a new list. No check gives an empty list. Ids of rules that the database no
		' longer returns were never listed, so they drop out here.
		Return result   ' current values of rules in user selection
		' The return value of the DropDownControl, in this case, the list of selected most-used JobMgrActivStatusRules
		' canceling this dialog will ignore the returnvalue of EditValue() and restores the previous selected state of the rules
		' restore the state of the last selected rule items in the listbox
	End Function

	''' <summary>
	''' The popup checkbox doesn't update its items by default, so repopulate the checkbox items before dropping down
	''' </summary>
	Private Sub EditorButton_Click() Handles editButton.Click
		' implementation ad 3
		' Change of rules in detailed dialog by user

		' List of checked selected rules
		jobMgrActivStatusRulesCurrent_tblIds.Clear()

		' rules selected in listBox
		For Each rule As JobMgrActivStatusRule_cls In clb.CheckedItems
			' Saves the current checks before the edit callback runs. The reload below
			' rebuilds the items from the database and restores checks only from these ids.
			' Without this step, checks changed in the drop-down would be lost.
			jobMgrActivStatusRulesCurrent_tblIds.Add(rule.JobMgrTblId)
		Next

		' No change is yet in the list of rules in database but an edit of the list could happen in 
		JobMgrActivStatusRulesEdit.Invoke()

		' updates the view of the listBox in grid on return
		CheckedListboxLoadItems()

	End Sub

	''' <summary>
	''' Add Rules page of dialog
	''' </summary>
	''' <remarks></remarks>
	Private Sub CheckedListboxLoadItems()

		' add a listbox for JobMgrRules user selection
		clb.Items.Clear()

		' List of all rules from database (needs to be selected from database)
		For Each rule As JobMgrActivStatusRule_cls In JobMgrActivStatusRulesGetFromDB.Invoke
			' restore state: item is selected or not?
			Dim isChecked = False

			' check if present rule is in selction list
			If jobMgrActivStatusRulesCurrent_tblIds.Contains(rule.JobMgrTblId) Then
				' Ids are matched with ordinal, case-sensitive string equality. A rule whose
				' id is not in the list is shown unchecked.
				isChecked = True
			End If
			' insert present rule in listbox as item with availabel states
			clb.Items.Add(rule, isChecked)
		Next

	End Sub

End Class
