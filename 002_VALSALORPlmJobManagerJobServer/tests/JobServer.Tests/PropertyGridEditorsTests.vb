Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports JFCollectionEditor
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig
Imports VALSALOR.PlmJobManager.JobServer.ProcessState
Imports VALSALOR.PlmJobManager.JobServer.SubActions
Imports Xunit

''' <summary>
''' The grid's editors driven as the PropertyGrid drives them: EditValue with the grid's context
''' and services, drop-downs shown in a window of their own, and the modal dialogs answered by a
''' user (a timer on the test's thread). One class, so no two of these windows are open at once.
''' </summary>
<Collection("CmdToolsLib")>
Public Class PropertyGridEditorsTests

#Region "The grid and the user"

    ''' <summary>
    ''' The PropertyGrid's side of an edit: the edited object, the editor service, and the
    ''' drop-down window in which the user's Pick runs before the drop-down closes.
    ''' </summary>
    Private Class GridSite
        Implements ITypeDescriptorContext, IWindowsFormsEditorService

        ''' <summary>
        ''' The object being edited, as a real grid would pass it; editors read it to find the
        ''' object that owns the property, such as the settings entry or the site group.
        ''' </summary>
        Public Property Instance As Object Implements ITypeDescriptorContext.Instance
        ''' <summary>
        ''' Acts as the user inside a drop-down: it gets the editor's control while that control is
        ''' shown, and reads, checks or clicks in it. When it is Nothing, the drop-down opens and
        ''' closes with no input.
        ''' </summary>
        Public Pick As Action(Of Control)
        ''' <summary>
        ''' Set only by CloseDropDown and cleared at the start of each DropDownControl, so after an
        ''' edit it tells whether the editor asked to close its own drop-down.
        ''' </summary>
        Public ClosedByEditor As Boolean

        ''' <summary>
        ''' Only the editor service is offered, and it is this object itself; a request for any
        ''' other service type gets Nothing, as from a grid without that service.
        ''' </summary>
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(IWindowsFormsEditorService), Me, Nothing)
        End Function

        ''' <summary>
        ''' Unlike a grid's drop-down, this call returns as soon as Pick is done, whether or not the
        ''' editor called CloseDropDown. The editor then reads the control's state, just as it would
        ''' after a real close.
        ''' </summary>
        Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
            ClosedByEditor = False
            Using holder As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False}
                control.Dock = DockStyle.Fill
                holder.Controls.Add(control)
                ' The holder is shown without being modal, so no message loop of its own runs; the
                ' DoEvents calls pump this thread's queue instead.
                holder.Show()
                ' Lets the control create its handle and fill its items before Pick reads or sets
                ' them.
                Application.DoEvents()
                Pick?.Invoke(control)
                ' Processes messages queued by Pick's clicks and checks before the editor reads
                ' the result.
                Application.DoEvents()
                ' Taken out before the Using block disposes the holder, since disposing a form
                ' disposes its child controls. The editor still uses its control after this call
                ' returns.
                holder.Controls.Remove(control)
            End Using
        End Sub

        ''' <summary>
        ''' Only records the request; the drop-down ends anyway when Pick returns.
        ''' </summary>
        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
            ClosedByEditor = True
        End Sub

        ''' <summary>
        ''' A real modal loop runs here, and it is inside this loop that DialogUser's timer gets its
        ''' ticks.
        ''' </summary>
        Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return dialog.ShowDialog()
        End Function

        ''' <summary>
        ''' Neither property is ever set, so editors that read them get Nothing.
        ''' </summary>
        Public ReadOnly Property Container As IContainer Implements ITypeDescriptorContext.Container
        Public ReadOnly Property PropertyDescriptor As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor

        ''' <summary>
        ''' Always agrees, so an editor that asks before changing the component goes ahead.
        ''' </summary>
        Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function

        Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
        End Sub
    End Class

    ''' <summary>
    ''' Answers the modal dialogs an edit opens: each window of this thread that isDialog accepts
    ''' goes to answer, which works in it and returns the button that closes it.
    ''' </summary>
    Private Class DialogUser
        ''' <summary>
        ''' Chooses which open windows are the dialog to answer; any other window is left alone
        ''' until the timeout.
        ''' </summary>
        Private ReadOnly isDialog As Func(Of Form, Boolean)
        Private ReadOnly answer As Func(Of Form, DialogResult)
        ''' <summary>
        ''' Counts the dialogs handed to answer, so a test can prove that a question was asked, or
        ''' that it was not (0).
        ''' </summary>
        Public Answered As Integer

        Public Sub New(isDialog_p As Func(Of Form, Boolean), answer_p As Func(Of Form, DialogResult))
            isDialog = isDialog_p
            answer = answer_p
        End Sub

        ''' <summary>
        ''' A Windows Forms timer fires only while this thread pumps messages. Ticks therefore
        ''' arrive during the modal loops that edit opens, such as ShowDialog or a message box, and
        ''' not while plain code runs. The result is edit's own return value.
        ''' </summary>
        Public Function Run(Of T)(edit As Func(Of T)) As T
            Dim failure As Exception = Nothing
            Dim seen As New HashSet(Of Form)
            Dim ticks = 0
            Using tmr As New Timer With {.Interval = 50}
                AddHandler tmr.Tick,
                    Sub()
                        ticks += 1
                        ' InvokeRequired being False keeps windows of this thread only; seen drops
                        ' windows already answered that may still be visible while closing.
                        Dim open = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso Not f.InvokeRequired AndAlso Not seen.Contains(f)).ToList
                        ' When several matching windows are open, the first one in
                        ' Application.OpenForms order is answered.
                        Dim dlg = open.FirstOrDefault(isDialog)
                        If dlg Is Nothing Then
                            ' Nothing to answer for 10 s: any other window is closed so the test ends.
                            If ticks > 200 Then open.ForEach(Sub(f) f.DialogResult = DialogResult.Abort)
                            Return
                        End If
                        ' Recorded before answer runs, so the same form is never handed to answer
                        ' twice, even if another tick comes while it is still being closed.
                        seen.Add(dlg)
                        Answered += 1
                        Try
                            ' Setting DialogResult on a modal form closes it, and its ShowDialog
                            ' returns this value to the editor.
                            dlg.DialogResult = answer(dlg)
                        Catch ex As Exception
                            ' The failure is kept and rethrown by Run once edit returns. Abort
                            ' still closes the dialog, so the edit does not hang on it.
                            failure = ex
                            dlg.DialogResult = DialogResult.Abort
                        End Try
                    End Sub
                ' Started before edit so the timer is already running when the first modal loop
                ' begins.
                tmr.Start()
                Dim result = edit()
                tmr.Stop()
                ' Wrapped so that the test shows the failure came from the dialog code, with the
                ' original kept as the inner exception.
                If failure IsNot Nothing Then Throw New InvalidOperationException("in the dialog: " & failure.Message, failure)
                Return result
            End Using
        End Function
    End Class

    Private Shared Function IsCollectionDialog(f As Form) As Boolean
        Return TypeOf f Is JFCollectionEditorForm
    End Function

    ''' <summary>
    ''' Matched by the form's type name and exact title together, so only the one expected message
    ''' box is answered.
    ''' </summary>
    Private Shared Function IsMessageBox(title As String) As Func(Of Form, Boolean)
        Return Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Text = title
    End Function

    ''' <summary>
    ''' Depth-first search: each child is tested before its own children, and the first Button whose
    ''' Text matches wins. Nothing is returned when no button matches, so PerformClick on that
    ''' result fails the test.
    ''' </summary>
    Private Shared Function ButtonGet(parent As Control, text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text = text Then Return CType(c, Button)
            Dim inner = ButtonGet(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the editor's list drop-down for value; the user sees the items and clicks pick
    ''' (Nothing: closes it without a pick).
    ''' </summary>
    Private Shared Function DropDownPick(editor As UITypeEditor, instance As Object, value As Object, pick As String) As (Shown As String(), Value As Object)
        ' Stays Nothing if the editor never opens its drop-down.
        Dim shown As String() = Nothing
        Dim site As New GridSite With {.Instance = instance}
        site.Pick = Sub(ctl)
                        ' The cast requires the editor's drop-down to be a ListBox; any other
                        ' control makes the test fail here.
                        Dim box = CType(ctl, ListBox)
                        shown = box.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
                        ' The editor reads this selection after DropDownControl returns and builds
                        ' its result from it.
                        If pick IsNot Nothing Then box.SelectedItem = pick
                    End Sub
        ' The same site serves as both context and service provider, as a grid passes both.
        Dim edited = editor.EditValue(site, site, value)
        Return (shown, edited)
    End Function

#End Region

#Region "List editors on JFCollectionEditorForm"

    ''' <summary>
    ''' Runs one edit that ends with OK and one that ends with Cancel. The expectations show names
    ''' read back wrapped in # ('Date' reads as '#Date#'), while the item added through the Add
    ''' button keeps an empty name.
    ''' </summary>
    <Fact>
    Sub ListEditor_OkGivesTheEditedList_CancelTheOriginalUnchanged()
        Dim original As New CustomVariables_cls
        original.Variables.Add(New CustomVariable_cls With {.Name = "Date"})
        Dim site As New GridSite With {.Instance = New OpenFileRule}
        ' In the dialog the user renames the selected variable and adds one.
        Dim editing = Function(close As DialogResult) New DialogUser(AddressOf IsCollectionDialog,
            Function(dlg)
                ' The dialog holds exactly one PropertyGrid among its direct controls, and its
                ' SelectedObject is the selected variable.
                Dim grid = dlg.Controls.OfType(Of PropertyGrid).Single
                CType(grid.SelectedObject, CustomVariable_cls).Name = "Day"
                ButtonGet(dlg, "Add").PerformClick()
                Return close
            End Function)

        ' After OK, the result holds the rename and the new item, while original still shows the
        ' old name. This proves the dialog edited copies, not the caller's items.
        Dim edited = CType(editing(DialogResult.OK).Run(Function() New CustomVariablesEditor().EditValue(site, site, original)), CustomVariables_cls)
        Assert.Equal({"#Day#", ""}, edited.Variables.Select(Function(v) v.Name))
        Assert.Equal({"#Date#"}, original.Variables.Select(Function(v) v.Name))

        ' Cancel gives back the very same instance that was passed in.
        Dim cancelled = editing(DialogResult.Cancel).Run(Function() New CustomVariablesEditor().EditValue(site, site, original))
        Assert.Same(original, cancelled)
        Assert.Equal({"#Date#"}, original.Variables.Select(Function(v) v.Name))
    End Sub

    ''' <summary>
    ''' Packs the three Theory arguments. items pulls the IList out of the editor's value, whether
    ''' that value is itself the list or a wrapper holding it.
    ''' </summary>
    Private Shared Function ListRow(editor As UITypeEditor, value As Object, items As Func(Of Object, IList)) As Object()
        Return {editor, value, items}
    End Function

    ''' <summary>
    ''' One row per collection editor, each with a one-item value, so the expected counts in the
    ''' Theory are 1 before and 2 after.
    ''' </summary>
    Public Shared Iterator Function ListEditors() As IEnumerable(Of Object())
        Yield ListRow(New CustomVariablesEditor, New CustomVariables_cls With {.Variables = New List(Of CustomVariable_cls) From {New CustomVariable_cls With {.Name = "Date"}}},
                      Function(v) CType(v, CustomVariables_cls).Variables)
        Yield ListRow(New OpenFileRulesEditor, New OpenFileRules With {.Rules = New List(Of OpenFileRule) From {New OpenFileRule With {.RuleName = "pdf"}}},
                      Function(v) CType(v, OpenFileRules).Rules)
        Yield ListRow(New UserAccessRulesEditor, New UserAccessRules With {.Rules = New List(Of UserAccessRule) From {New UserAccessRule}},
                      Function(v) CType(v, UserAccessRules).Rules)
        Yield ListRow(New JobControlActivStatusEditor, New List(Of JobControlActivStatus_cls) From {New JobControlActivStatus_cls With {.RuleName = "r1"}},
                      Function(v) CType(v, IList))
        Yield ListRow(New JobMgrActivStatusEditor, New List(Of JobMgrActivStatusRule_cls) From {New JobMgrActivStatusRule_cls With {.JobMgrTblId = "7"}},
                      Function(v) CType(v, IList))
        Yield ListRow(New VolMap_Editor_cls, New VolMapSite_cls From {New VolMap_cls With {.VolumeID = "vol1", .VolumePath = "/data/vol1"}},
                      Function(v) CType(v, IList))
        Yield ListRow(New JobManagerMailServerConfigsEditor_cls, New List(Of MailServerConfig_cls) From {New MailServerConfig_cls With {.Name = "smtp"}},
                      Function(v) CType(v, IList))
        Yield ListRow(New ReplacingRulesEditor, New ReplacingRules_cls With {.Rules = New List(Of ReplacingRule_cls) From {New ReplacingRule_cls With {.Name = "slash"}}},
                      Function(v) CType(v, ReplacingRules_cls).Rules)
        Yield ListRow(New ResultColumnDefinitions_Editor_cls, New ColumnDefinitions From {New ColumnDefinition},
                      Function(v) CType(v, IList))
        Yield ListRow(New ProcStateDefinitions_Editor_cls, New ProcStates From {New ProcState("A", "to do")},
                      Function(v) CType(v, IList))
        ' Both rows use the same list class, but the two editors read different lists in it:
        ' TC_Objecttypes for one, Items for the other.
        Dim tcTypes As New DatsetObjectTypesList_cls
        tcTypes.TC_Objecttypes.Add(New TCDatsetObjectTyp("NX", "UGMASTER", "master (UGMASTER)", "UGMASTER", "Master", "UGMASTER", "UGPART"))
        Yield ListRow(New ObjectTypeDefinitions_Editor_cls, tcTypes, Function(v) CType(v, DatsetObjectTypesList_cls).TC_Objecttypes)
        Dim sapTypes As New DatsetObjectTypesList_cls
        sapTypes.Items.Add(New DatsetObjectTyp("M3D", "Modell", "M3D", "M3D"))
        Yield ListRow(New SAPObjectTypeDefinitions_Editor_cls, sapTypes, Function(v) CType(v, DatsetObjectTypesList_cls).Items)
    End Function

    ''' <summary>
    ''' The dialog's own list is captured through ValueGet, so it can be compared with the caller's
    ''' list by reference.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(ListEditors))>
    Sub ListEditor_EditsACloneOfItsOwnList(editor As UITypeEditor, value As Object, items As Func(Of Object, IList))
        Dim original = items(value)
        Dim count = original.Count
        Dim dialogList As IList = Nothing
        Dim user As New DialogUser(AddressOf IsCollectionDialog,
            Function(dlg)
                dialogList = CType(CType(dlg, JFCollectionEditorForm).ValueGet, IList)
                ButtonGet(dlg, "Add").PerformClick()
                Return DialogResult.OK
            End Function)
        Dim site As New GridSite

        Dim edited = user.Run(Function() editor.EditValue(site, site, value))

        Assert.Equal(1, user.Answered)
        ' Copy checks: the dialog's list is a different object, its indexer has the same item
        ' type, and none of its items is one of the original instances (compared with Is). This
        ' means the items themselves were cloned.
        Assert.NotSame(original, dialogList)
        Assert.Equal(original.GetType.GetProperty("Item").PropertyType, dialogList.GetType.GetProperty("Item").PropertyType)
        Assert.DoesNotContain(dialogList.Cast(Of Object), Function(item) original.Cast(Of Object).Any(Function(o) o Is item))
        ' The result has the value's own type, so a wrapper comes back as the same kind of
        ' wrapper; it carries the added item while the original count is unchanged.
        Assert.IsType(value.GetType, edited)
        Assert.Equal(count + 1, items(edited).Count)
        Assert.Equal(count, original.Count)
    End Sub

#End Region

#Region "Selectors and single editors"

    ''' <summary>
    ''' Both data sources are shared delegates set by the caller; the list reads the 'database', and
    ''' the button runs the caller's edit dialog.
    ''' </summary>
    <Fact>
    Sub JobMgrActivStatusSelector_ListsTheCallersRulesAndGivesTheCheckedIds()
        Dim db As New List(Of JobMgrActivStatusRule_cls)
        For Each id In {"1", "2", "3"}
            db.Add(New JobMgrActivStatusRule_cls With {.JobMgrTblId = id})
        Next
        JobMgrActivStatusSelector.JobMgrActivStatusRulesGetFromDB = Function() db
        ' The caller's rules dialog adds a rule to the database.
        JobMgrActivStatusSelector.JobMgrActivStatusRulesEdit = Function()
                                                                   db.Add(New JobMgrActivStatusRule_cls With {.JobMgrTblId = "4"})
                                                                   Return True
                                                               End Function
        Dim shown As String = "", afterEdit As String = ""
        ' Renders the list as ids with + on checked ones, e.g. "1,2+,3" when only id 2 is checked.
        Dim state = Function(box As CheckedListBox) String.Join(",", box.Items.Cast(Of JobMgrActivStatusRule_cls).Select(Function(r) r.JobMgrTblId & If(box.CheckedItems.Contains(r), "+", "")))
        Dim site As New GridSite With {.Instance = New JobMgrActivControlRuleAbsolute_cls}
        ' Checks index 2 (id "3") and clicks the single button. The edit adds id "4", and the list
        ' reloads keeping both checks, with the new item unchecked: "1,2+,3+,4".
        site.Pick = Sub(ctl)
                        Dim box = ctl.Controls.OfType(Of CheckedListBox).Single
                        shown = state(box)
                        box.SetItemChecked(2, True)
                        ctl.Controls.OfType(Of Button).Single.PerformClick()
                        afterEdit = state(box)
                    End Sub

        ' "9" is not in the database, so it is not shown and is dropped from the result; the
        ' result is a new list, while current keeps its contents.
        Dim current As New List(Of String) From {"2", "9"}
        Dim edited = New JobMgrActivStatusSelector().EditValue(site, site, current)
        Assert.Equal({"2", "9"}, current)

        Assert.Equal("1,2+,3", shown)
        Assert.Equal("1,2+,3+,4", afterEdit)
        Assert.Equal({"2", "3"}, CType(edited, List(Of String)))
    End Sub

    ''' <summary>
    ''' The caller's object-type picker: a check list of the types of the site it is loaded for.
    ''' </summary>
    Private Class ObjectTypesPicker
        Implements IObjectsTypeSelection

        ''' <summary>
        ''' One box serves both as the component handed to the editor and as the control shown in
        ''' the drop-down.
        ''' </summary>
        Public ReadOnly Box As New CheckedListBox
        Public SiteIdGetter As Func(Of String)
        ''' <summary>
        ''' Records the site id read at the last load, so the test can check which site the editor
        ''' asked for.
        ''' </summary>
        Public LoadedFor As String

        Public Sub SiteIdGetter_Set(siteIdGetter_p As Func(Of String)) Implements IObjectsTypeSelection.SiteIdGetter_Set
            SiteIdGetter = siteIdGetter_p
        End Sub

        ''' <summary>
        ''' Reloading always clears the box, so any checks set earlier are lost; the site's id only
        ''' affects LoadedFor.
        ''' </summary>
        Public Sub LoadOrUpdateObjectTypesForCurrentSite() Implements IObjectsTypeSelection.LoadOrUpdateObjectTypesForCurrentSite
            LoadedFor = SiteIdGetter()
            Box.Items.Clear()
            Box.Items.AddRange({"UGMASTER", "UGPART", "CATPART"})
        End Sub

        ''' <summary>
        ''' The site argument is not used; loading works as for the current site.
        ''' </summary>
        Public Sub LoadOrUpdateObjectTypesForSite(site As SiteDef_cls) Implements IObjectsTypeSelection.LoadOrUpdateObjectTypesForSite
            LoadOrUpdateObjectTypesForCurrentSite()
        End Sub

        Public Function ComponentModelComponent_Get() As Component Implements IObjectsTypeSelection.ComponentModelComponent_Get
            Return Box
        End Function

        Public Function SelectedObjectTypes_Get() As IEnumerable(Of IDatsetObjectTyp) Implements IObjectsTypeSelection.SelectedObjectTypes_Get
            ' Each checked name is wrapped in a type whose three fields all carry that name.
            Return SelectedObjectTypeNamesForSQLSelect_Get.Select(Function(n) CType(New DatsetObjectTyp(n, n, n), IDatsetObjectTyp))
        End Function

        Public Function SelectedObjectTypeNamesForSQLSelect_Get() As IEnumerable(Of String) Implements IObjectsTypeSelection.SelectedObjectTypeNamesForSQLSelect_Get
            ' Checked names come out in the box's item order, not in the order they were checked.
            Return Box.CheckedItems.Cast(Of String).ToList
        End Function

        ''' <summary>
        ''' Checks are set from the grid's text first, so the box opens showing the current value.
        ''' </summary>
        Public Function GridDisplayComponent_Get(currentText_p As String) As Component Implements IObjectsTypeSelection.GridDisplayComponent_Get
            ComponentText_Set(currentText_p)
            Return Box
        End Function

        Public Function ComponentText_Get() As String Implements IObjectsTypeSelection.ComponentText_Get
            Return String.Join(",", SelectedObjectTypeNamesForSQLSelect_Get)
        End Function

        ''' <summary>
        ''' Checks exactly the items whose names appear in the comma list and unchecks the rest.
        ''' "UGMASTER" checks index 0 only; an empty string splits to one empty name and checks
        ''' nothing.
        ''' </summary>
        Public Sub ComponentText_Set(Text_p As String) Implements IObjectsTypeSelection.ComponentText_Set
            Dim names = Text_p.Split(","c)
            For i = 0 To Box.Items.Count - 1
                Box.SetItemChecked(i, names.Contains(CStr(Box.Items(i))))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The picker and the site-id getter are shared fields of the editor, set here and not restored
    ''' afterwards.
    ''' </summary>
    <Fact>
    Sub ObjectTypeSelectionEditor_ShowsTheCallersPickerForTheCurrentSite()
        Dim picker As New ObjectTypesPicker
        ObjectTypeSelectionEditor_cls.objectTypeSelection = picker
        ObjectTypeSelectionEditor_cls.CurrentSiteIdGetter = Function() "tc11"
        Dim shown As Control = Nothing
        Dim site As New GridSite
        ' "UGMASTER" is already checked from the value, and index 2 adds "CATPART", so the text
        ' comes back in item order: "UGMASTER,CATPART".
        site.Pick = Sub(ctl)
                        shown = ctl
                        picker.Box.SetItemChecked(2, True)
                    End Sub

        Dim edited = New ObjectTypeSelectionEditor_cls().EditValue(site, site, "UGMASTER")

        Assert.Equal("tc11", picker.LoadedFor)
        ' The drop-down shows the picker's own box, not a copy of it.
        Assert.Same(picker.Box, shown)
        Assert.Equal("UGMASTER,CATPART", edited)
        ' A value never set opens the picker with nothing checked.
        site.Pick = Nothing
        Assert.Equal("", New ObjectTypeSelectionEditor_cls().EditValue(site, site, Nothing))
    End Sub

    ''' <summary>
    ''' The tokens are every public property of VolMap_cls, each wrapped in #, in reflection order.
    ''' The Finally block clears the shared type even when an assertion fails.
    ''' </summary>
    <Fact>
    Sub PropertyGitterVarEditors_OfferThePropertyTokensOfTheGivenType()
        Dim selector As New PropertyGitterVar_Selector_cls
        Dim append As New PropertyGitterVar_Append_cls
        Dim tokens = GetType(VolMap_cls).GetProperties.Select(Function(p) "#" & p.Name & "#").ToArray
        PropertyGitterVar_Selector_cls.ObjectType = GetType(VolMap_cls)
        Try
            ' The selector replaces the value with the picked token, while the append editor adds
            ' the pick to the end of the existing text.
            Dim chosen = DropDownPick(selector, New CustomVariable_cls, "", "#VolumeID#")
            Assert.Equal(tokens, chosen.Shown)
            Assert.Equal("#VolumeID#", chosen.Value)
            Dim appended = DropDownPick(append, New OpenFileRule, "-id ", "#VolumePath#")
            Assert.Equal(tokens, appended.Shown)
            Assert.Equal("-id #VolumePath#", appended.Value)
            ' With no pick, the text comes back as it was.
            Assert.Equal("-id ", DropDownPick(append, New OpenFileRule, "-id ", Nothing).Value)
            ' The token the value is, preselected, is not appended again when the user picks nothing.
            Assert.Equal("#VolumePath#", DropDownPick(append, New OpenFileRule, "#VolumePath#", Nothing).Value)

            ' No type given: no drop-down, the text stays.
            PropertyGitterVar_Selector_cls.ObjectType = Nothing
            ' Without a type there is no drop-down style, and EditValue returns the text
            ' unchanged.
            Assert.Equal(UITypeEditorEditStyle.None, selector.GetEditStyle(New GridSite))
            Assert.Equal(UITypeEditorEditStyle.None, append.GetEditStyle(New GridSite))
            Assert.Equal("-id ", append.EditValue(New GridSite, New GridSite, "-id "))
        Finally
            PropertyGitterVar_Selector_cls.ObjectType = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The offered names come from a shared list, shown in its stored order.
    ''' </summary>
    <Fact>
    Sub JobManagerMailConfigsEditor_OffersTheConfiguredMailConfigs()
        JobManagerMailConfigsEditor_cls.JobManagerMailConfigs = New List(Of String) From {"smtp-main", "smtp-backup"}
        Dim editor As New JobManagerMailConfigsEditor_cls

        Dim picked = DropDownPick(editor, Nothing, "smtp-main", "smtp-backup")
        Assert.Equal({"smtp-main", "smtp-backup"}, picked.Shown)
        Assert.Equal("smtp-backup", picked.Value)
        ' With no pick, the current value is kept, and a Nothing value stays Nothing.
        Assert.Equal("smtp-main", DropDownPick(editor, Nothing, "smtp-main", Nothing).Value)
        Assert.Null(DropDownPick(editor, Nothing, Nothing, Nothing).Value)
        ' A grid without the editor service gets the value back unchanged.
        Assert.Equal("smtp-main", editor.EditValue(Nothing, New ServiceContainer, "smtp-main"))
    End Sub

    ''' <summary>
    ''' Both shared settings are saved first and restored in Finally, because other tests read them
    ''' too.
    ''' </summary>
    <Fact>
    Sub SubActionSelectors_OfferActionsSubActionsXmlFilesAndSwitches()
        ' The command-line tools library lies next to the tests, as in the host's public bin folder.
        Dim binBefore = SubActionSettings_cls.BinPublic_ClientServer_DP
        Dim listBefore = SubActionSettings_cls.SubActionSettingsListCurrent
        ' The editors look for the tools library under the test's base directory, and the action
        ' and sub-action lists are what it provides there.
        SubActionSettings_cls.BinPublic_ClientServer_DP = AppDomain.CurrentDomain.BaseDirectory
        ' Registered in the current list; the XML name expected below is built from its Name,
        ' Action and Subaction.
        Dim nightly As New SubActionSettings_cls With {.Name = "Nightly", .Action = "FileCopy", .Subaction = "CopyFiles"}
        SubActionSettings_cls.SubActionSettingsListCurrent = New List(Of SubActionSettings_cls) From {nightly}
        Try
            Dim action = DropDownPick(New Actions_TypeEditor_cls, nightly, "FileCopy", "ReportExport")
            Assert.Equal({"FileCopy", "LogCleanup", "ReportExport"}, action.Shown)
            Assert.Equal("ReportExport", action.Value)
            ' The sub-actions offered depend on the Action of the edited instance: "ReportExport"
            ' offers two.
            Dim subAction = DropDownPick(New SubActions_TypeEditor_cls, New SubActionSettings_cls With {.Action = "ReportExport"}, "", "ExportXml")
            Assert.Equal({"ExportCsv", "ExportXml"}, subAction.Shown)
            Assert.Equal("ExportXml", subAction.Value)
            Dim xml = DropDownPick(New SubActionXML_Selector_cls, nightly, "", "Nightly_#FileCopy_#CopyFiles.xml")
            Assert.Equal({"Nightly_#FileCopy_#CopyFiles.xml"}, xml.Shown)
            Assert.Equal("Nightly_#FileCopy_#CopyFiles.xml", xml.Value)

            ' Each of these selectors offers a fixed pair of values; a value outside the pair,
            ' such as "keep", survives when nothing is picked.
            Dim onOff = DropDownPick(New ON_OFF_Selector_cls, nightly, "ON", "OFF")
            Assert.Equal({"ON", "OFF"}, onOff.Shown)
            Assert.Equal("OFF", onOff.Value)
            Dim trueFalse = DropDownPick(New TRUE_FALSE_Selector_cls, nightly, "False", "True")
            Assert.Equal({"True", "False"}, trueFalse.Shown)
            Assert.Equal("True", trueFalse.Value)
            Assert.Equal("keep", DropDownPick(New TRUE_FALSE_Selector_cls, nightly, "keep", Nothing).Value)
        Finally
            SubActionSettings_cls.BinPublic_ClientServer_DP = binBefore
            SubActionSettings_cls.SubActionSettingsListCurrent = listBefore
        End Try
    End Sub

    ''' <summary>
    ''' The group names come from a fixed list of four. A Nothing value with no pick stays Nothing,
    ''' and a grid without the editor service gets the value back.
    ''' </summary>
    <Fact>
    Sub SiteGroupEditors_OfferGroupNamesAndTheJobManagersSites()
        Dim group As New SiteGroupDef_cls
        Dim named = DropDownPick(New SiteGroupNamesList_Editor_cls, group, "Test", "Prod")
        Assert.Equal({"Dev", "Test", "Acc", "Prod"}, named.Shown)
        Assert.Equal("Prod", named.Value)
        Assert.Null(DropDownPick(New SiteGroupNamesList_Editor_cls, New SiteGroupDef_cls, Nothing, Nothing).Value)
        Assert.Equal("Test", New SiteGroupNamesList_Editor_cls().EditValue(Nothing, New ServiceContainer, "Test"))

        ' Saved first and restored in Finally, because the site list is shared.
        Dim sitesBefore = SiteGroupsDef_cls.CurrentSitesInJobManager
        SiteGroupsDef_cls.CurrentSitesInJobManager = New List(Of String) From {"tc10", "tc11", "tc12"}
        Try
            Dim shown As String = ""
            Dim site As New GridSite With {.Instance = group}
            ' Checks come from the current value. "gone" is not a known site, so it is neither
            ' shown nor kept, and index 2 adds "tc12".
            site.Pick = Sub(ctl)
                            Dim box = CType(ctl, CheckedListBox)
                            shown = String.Join(",", box.Items.Cast(Of String).Select(Function(s) s & If(box.CheckedItems.Contains(s), "+", "")))
                            box.SetItemChecked(2, True)
                        End Sub
            Dim members = New SiteGroupMembersList_Editor_cls().EditValue(site, site, New List(Of String) From {"tc11", "gone"})
            Assert.Equal("tc10,tc11+,tc12", shown)
            ' The result lists checked sites in the job manager's order; without the editor
            ' service, the same list instance comes back.
            Assert.Equal({"tc11", "tc12"}, CType(members, List(Of String)))
            Assert.Same(members, New SiteGroupMembersList_Editor_cls().EditValue(Nothing, New ServiceContainer, members))
        Finally
            SiteGroupsDef_cls.CurrentSitesInJobManager = sitesBefore
        End Try
    End Sub

    ''' <summary>
    ''' The form and the save step are both supplied by the caller through shared delegates; the
    ''' form writes the text back to the definition only when it closes with OK.
    ''' </summary>
    <Fact>
    Sub GenericScriptEditor_EditsTheDefinitionInTheCallersFormAndSaves()
        Dim saved = 0
        GenericScriptEditor.SaveProperties_Delegate = Sub() saved += 1
        GenericScriptEditor.EditForm_Get_Delegate =
            Function(def)
                Dim frm As New Form With {.Text = "Generic script"}
                Dim box As New TextBox With {.Name = "Script", .Text = def.Script}
                frm.Controls.Add(box)
                AddHandler frm.FormClosed, Sub() If frm.DialogResult = DialogResult.OK Then def.Script = box.Text
                Return frm
            End Function
        Dim user As New DialogUser(Function(f) f.Text = "Generic script",
                                   Function(f)
                                       ' Finds the text box by its Name "Script" and appends to
                                       ' the script text.
                                       f.Controls("Script").Text &= ".vbs"
                                       Return DialogResult.OK
                                   End Function)
        Dim site As New GridSite
        Dim script As New GenericScript_Def With {.Script = "export"}

        ' The same definition comes back, changed in place, and one save is counted.
        Dim edited = user.Run(Function() New GenericScriptEditor().EditValue(site, site, script))
        Assert.Same(script, edited)
        Assert.Equal("export.vbs", script.Script)
        Assert.Equal(1, saved)

        ' No definition yet: the form edits a new one, which the grid receives.
        Dim created = user.Run(Function() New GenericScriptEditor().EditValue(site, site, Nothing))
        Assert.Equal(".vbs", CType(created, GenericScript_Def).Script)
        Assert.Equal(2, saved)
    End Sub

    <Fact>
    Sub JobControlErrorCountResetEditor_ConfirmedGivesANewCounter()
        Dim counter As New JobControlErrorCount_cls With {.ErrorCountN = 3, .ProcessedObjectsN = 40}
        ' Builds a user that answers the reset question with the given button.
        Dim confirming = Function(answer As DialogResult) New DialogUser(IsMessageBox("Reset Error Count?"), Function(f) answer)
        Dim site As New GridSite

        ' Cancel keeps the same counter; OK gives a new counter at 0 and 0, while the old one
        ' keeps its 3 and 40.
        Dim kept = confirming(DialogResult.Cancel).Run(Function() New JobControlErrorCountResetEditor().EditValue(site, site, counter))
        Assert.Same(counter, kept)

        Dim reset = CType(confirming(DialogResult.OK).Run(Function() New JobControlErrorCountResetEditor().EditValue(site, site, counter)), JobControlErrorCount_cls)
        Assert.NotSame(counter, reset)
        Assert.Equal({0, 0}, {reset.ErrorCountN, reset.ProcessedObjectsN})
        Assert.Equal({3, 40}, {counter.ErrorCountN, counter.ProcessedObjectsN})
    End Sub

    ''' <summary>
    ''' A configured editor that notes the file it was opened with.
    ''' </summary>
    Private Shared Function FileEditorCommand(dir As String) As String
        ' Writes a shell script that stores its first argument in opened.txt, with no newline. Run
        ' as "/bin/sh <script>", the editor is started with the file path as $1, and the file then
        ' holds exactly that path.
        Dim script = Path.Combine(dir, "editor.sh")
        File.WriteAllText(script, "printf '%s' ""$1"" > """ & Path.Combine(dir, "opened.txt") & """" & vbLf)
        Return "/bin/sh " & script
    End Function

    ''' <summary>
    ''' Polls every 50 ms, so the 5000 ms default gives 100 tries. Requiring a length above 0 avoids
    ''' reading opened.txt before the script has written into it. On timeout the result is Nothing.
    ''' </summary>
    Private Shared Function OpenedFileGet(dir As String, Optional waitMs As Integer = 5000) As String
        Dim opened = Path.Combine(dir, "opened.txt")
        For i = 1 To waitMs \ 50
            If File.Exists(opened) AndAlso New FileInfo(opened).Length > 0 Then Return File.ReadAllText(opened)
            Threading.Thread.Sleep(50)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The user agrees to create the marker file; the editor then writes a notice into it and opens
    ''' it with the configured command. Once the file exists, the control reports the job server as
    ''' inactive.
    ''' </summary>
    <Fact>
    Sub InactivIfFileExistsEditor_CreatesTheMarkerFileAndOpensItInTheEditor()
        Dim dir = NewTempDir()
        JobServerActivControl_InactivIfFileExistsEditor.scriptEditor_DPNE = FileEditorCommand(dir)
        Dim control As New JobServerActivControl_cls With {.InactivIfFileExists_File_DPNE = Path.Combine(dir, "JobServerIsInactive.txt")}
        Dim site As New GridSite With {.Instance = control}
        Dim user As New DialogUser(IsMessageBox("Inactiv if File Exists - generate File?"), Function(f) DialogResult.OK)

        Dim edited = user.Run(Function() New JobServerActivControl_InactivIfFileExistsEditor().EditValue(site, site, control.InactivIfFileExists_File_DPNE))

        Assert.Equal(control.InactivIfFileExists_File_DPNE, edited)
        Assert.Contains("NO new job will be executed", File.ReadAllText(control.InactivIfFileExists_File_DPNE))
        Assert.Equal(control.InactivIfFileExists_File_DPNE, OpenedFileGet(dir))
        Dim msg As String = ""
        Assert.True(control.JobServerInactiv_Check(msg))
    End Sub

    ''' <summary>
    ''' Runs the editor in three cases, each with its own user: the question is declined, the file
    ''' already exists, and no name is given.
    ''' </summary>
    <Fact>
    Sub InactivIfFileExistsEditor_AsksOnlyForAMissingFileAndWantsAName()
        Dim dir = NewTempDir()
        JobServerActivControl_InactivIfFileExistsEditor.scriptEditor_DPNE = FileEditorCommand(dir)
        Dim marker = Path.Combine(dir, "JobServerIsInactive.txt")
        Dim control As New JobServerActivControl_cls With {.InactivIfFileExists_File_DPNE = marker}
        Dim site As New GridSite With {.Instance = control}
        Dim editor As New JobServerActivControl_InactivIfFileExistsEditor

        ' Declined: no file, nothing opened.
        Dim declining As New DialogUser(IsMessageBox("Inactiv if File Exists - generate File?"), Function(f) DialogResult.Cancel)
        ' After Cancel, no file is created and the editor is not started; a 1 s wait is enough to
        ' see that.
        declining.Run(Function() editor.EditValue(site, site, marker))
        Assert.Equal(1, declining.Answered)
        Assert.False(File.Exists(marker))
        Assert.Null(OpenedFileGet(dir, 1000))

        ' An existing file opens at once.
        File.WriteAllText(marker, "by hand")
        ' Any message box would be answered and counted, so an Answered of 0 proves that no
        ' question was asked before the existing file was opened.
        Dim anyQuestion As New DialogUser(Function(f) f.GetType.Name = "MessageBoxForm", Function(f) DialogResult.Cancel)
        anyQuestion.Run(Function() editor.EditValue(site, site, marker))
        Assert.Equal(0, anyQuestion.Answered)
        Assert.Equal(marker, OpenedFileGet(dir))

        ' No file name: a warning, and the value stays.
        Dim warned As New DialogUser(IsMessageBox("JSAC - Inactiv if File Exists"), Function(f) DialogResult.OK)
        ' An empty name brings only the warning box, and the empty value is returned as it was.
        Assert.Equal("", warned.Run(Function() editor.EditValue(site, site, "")))
        Assert.Equal(1, warned.Answered)
    End Sub

#End Region

End Class
