' Defines the serializable site-group configuration and the two drop-down editors that a property
' grid uses to edit it. SiteGroupsDef_cls owns the list of SiteGroupDef_cls entries and finds the
' active group that contains a given site. Its two shared lists carry state between the groups and
' the editors. The members editor builds its checklist from CurrentSitesInJobManager, which must
' be filled before editing, and each set of Members puts that list reference into
' CurrentMembersOfSiteGroup. Option Compare Text makes the Like test in ClientCanExecuteCheck
' ignore case.
Option Compare Text

Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design
Imports VALSALOR.Tools.OrderedPropertyGrid

<Serializable> _
Public Class SiteGroupsDef_cls
    Public Const ClassKey As String = "SiteGroupsDef" 'Section Key where to store the values in Global Config Table
    Public Property SiteGroups As List(Of SiteGroupDef_cls)
    ''' <summary>
    ''' Shared across all instances and read by SiteGroupMembersList_Editor_cls as the sites it
    ''' offers; while it is Nothing the editor shows an empty checklist.
    ''' </summary>
    Public Shared Property CurrentSitesInJobManager As List(Of String)
    ''' <summary>
    ''' Holds the same list object last passed to a SiteGroupDef_cls.Members setter, not a copy, so
    ''' later changes to that list show here too.
    ''' </summary>
    Public Shared Property CurrentMembersOfSiteGroup As New List(Of String)

    Sub New()
        ResetToDefaultValues()
    End Sub

    Sub ResetToDefaultValues()
        ' Replaces the list and drops all groups; the constructor calls this, so SiteGroups is not
        ' Nothing after creation.
        SiteGroups = New List(Of SiteGroupDef_cls)
    End Sub

    ''' <summary>
    ''' Returns the first active group, in list order, whose Members contain siteId_p ignoring case,
    ''' or Nothing if none does. Example: with group A (inactive, members S1) and group B (active,
    ''' members s1, S2), a search for S1 skips A and returns B.
    ''' </summary>
    Function SiteGroupDefGetBySiteID(siteId_p As String) As SiteGroupDef_cls
        Dim result As SiteGroupDef_cls = Nothing

        For Each SiteGrDef In SiteGroups
            If SiteGrDef.Activ Then
                Dim matchFound As Boolean = False
                For Each grSiteID In SiteGrDef.Members
                    ' Both sides are upper-cased so the match ignores case; siteId_p must not be
                    ' Nothing once an active group has a member, because ToUpper is called on it.
                    If grSiteID.ToUpper.Equals(siteId_p.ToUpper) Then
                        matchFound = True
                        Exit For
                    End If
                Next
                If matchFound Then
                    result = SiteGrDef
                    Exit For
                End If
            End If
        Next

        Return result
    End Function
End Class

''' <summary>
''' One site group as edited in a property grid; the Category, DisplayName, Description and
''' PropertyOrder attributes set how each property is shown there.
''' </summary>
<Serializable> _
<TypeConverter(GetType(PropertySorter))> _
Public Class SiteGroupDef_cls
    Const Cat01_SiteGroupSection As String = "Site Group settings"

    <DisplayName("Site Group Activ")> _
    <Description("defines if the site group is activ or not")> _
    <Category(Cat01_SiteGroupSection)> _
    <PropertyOrder(5)> _
    Public Property Activ As Boolean

    ''' <summary>
    ''' Picked from a drop-down of SiteGroupNamesEnum names, but stored as plain text, so any string
    ''' set in code is kept.
    ''' </summary>
    <DisplayName("Site Group Name")> _
    <Description("defines the name of the Site Group (default: Test)")> _
    <Category(Cat01_SiteGroupSection)> _
    <PropertyOrder(10)> _
    <Editor(GetType(SiteGroupNamesList_Editor_cls), GetType(UITypeEditor))> _
    Public Property Name As String


    <DisplayName("Site Group Type")> _
    <Description("defines the Site Group type" & vbCrLf & _
                 "EachToEach: all sites are equal (default)" & vbCrLf & _
                 "HUB: there is one lead site, all objects have to be refferenced to the HUB lead site")> _
    <Category(Cat01_SiteGroupSection)> _
    <PropertyOrder(20)> _
    Public Property Type As SiteGroupTypesEnum

    <DisplayName("HUB Lead Site")> _
    <Description("defines the leading site in a HUB Site Group" & vbCrLf & _
                 "if Site group type is set to EachToEach then you don't need to set the HUB Lead Site")> _
    <Category(Cat01_SiteGroupSection)> _
    <PropertyOrder(30)> _
      Public Property HubLeadSite As String

    ''' <summary>
    ''' The setter also publishes the list to SiteGroupsDef_cls.CurrentMembersOfSiteGroup; the
    ''' members editor returns a new list on each edit, so the shared field follows grid edits.
    ''' </summary>
    <DisplayName("Site Group Members")> _
    <Description("defines the members of the current Site Group")> _
    <Category(Cat01_SiteGroupSection)> _
    <PropertyOrder(40)> _
    <Editor(GetType(SiteGroupMembersList_Editor_cls), GetType(UITypeEditor))> _
    Public Property Members As List(Of String)
        Get
            Return Members_lp
        End Get
        Set(value As List(Of String))
            Members_lp = value
            SiteGroupsDef_cls.CurrentMembersOfSiteGroup = Members_lp
        End Set
    End Property
    Private Members_lp As List(Of String)


    ''' <summary>
    ''' Uses the same checklist editor as Members, so its choices are also limited to
    ''' CurrentSitesInJobManager.
    ''' </summary>
    <DisplayName("Sites to check")> _
    <Description("defines the sites which will be checked")> _
    <Category(Cat01_SiteGroupSection)> _
    <PropertyOrder(41)> _
    <Editor(GetType(SiteGroupMembersList_Editor_cls), GetType(UITypeEditor))> _
    Public Property MembersToCheck As List(Of String)

    ''' <summary>
    ''' Each entry is either * or a Like pattern for the machine name, as tested in
    ''' ClientCanExecuteCheck.
    ''' </summary>
    <DisplayName("Clients to execute check")> _
     <Description("defines a list of clients that are allowed to execute the tc multisite check" & vbCrLf & _
                  "default: * --> any client is allowed to do the check")> _
     <Category(Cat01_SiteGroupSection)> _
     <PropertyOrder(44)> _
     Public Property ClientsToExecuteTCMultiSiteCheck As String() = {"*"}

    Sub New()
        ResetToDefaultValues()
    End Sub

    ''' <summary>
    ''' Writes the backing field directly, so creating a group leaves CurrentMembersOfSiteGroup
    ''' unchanged; ClientsToExecuteTCMultiSiteCheck is not reset here and gets {*} only from its
    ''' initializer.
    ''' </summary>
    Sub ResetToDefaultValues()
        Activ = True
        Name = SiteGroupNamesEnum.Test.ToString
        Members_lp = New List(Of String)
        MembersToCheck = New List(Of String)
        Type = SiteGroupTypesEnum.EachToEach
        HubLeadSite = ""
    End Sub

    ''' <summary>
    ''' Gives the grid a readable label; an empty or Nothing Name falls back to the base ToString.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not String.IsNullOrEmpty(Name) Then
            Return "Site Group: " & Name
        Else
            Return MyBase.ToString
        End If
    End Function

    ''' <summary>
    ''' Returns True at the first entry that is exactly * or whose Like pattern matches this
    ''' machine's name; for example the entry build* matches machine BUILD07. An empty list returns
    ''' False.
    ''' </summary>
    Public Function ClientCanExecuteCheck() As Boolean
        For Each clientToCheck In ClientsToExecuteTCMultiSiteCheck
            If clientToCheck.Equals("*") Or _
               Environment.MachineName.ToUpper Like clientToCheck.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
End Class

''' <summary>
''' Drop-down editor that offers the SiteGroupNamesEnum names and returns the chosen one as a
''' string.
''' </summary>
Public Class SiteGroupNamesList_Editor_cls : Inherits UITypeEditor
    ''' <summary>
    ''' Set by EditValue and used by Listbox_ItemSelected to close the drop-down, so the handler
    ''' relies on EditValue having run first.
    ''' </summary>
    Private EditorService As IWindowsFormsEditorService

    Public Sub New()
    End Sub

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function


    Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
        ' Without the Windows Forms editor service, as outside a property grid, the value is
        ' returned unchanged.
        EditorService = provider.GetService(GetType(IWindowsFormsEditorService))
        If EditorService Is Nothing Then
            Return value
        End If

        Dim ListBox As New ListBox
        ListBox.BorderStyle = BorderStyle.None
        ' Closing on a selection change makes one click pick a name; DropDownControl below blocks
        ' until the drop-down closes.
        AddHandler ListBox.SelectedIndexChanged, AddressOf Listbox_ItemSelected

        ListBox.Items.AddRange([Enum].GetNames(GetType(SiteGroupNamesEnum)))
        EditorService.DropDownControl(ListBox)

        Dim returnString As String
        ' Closing without a pick keeps the current value, also when it is Nothing.
        If ListBox.SelectedItem Is Nothing Then
            returnString = CStr(value)
        Else
            returnString = ListBox.SelectedItem.ToString()
        End If
        ListBox.Dispose()

        Return returnString
    End Function

    Private Sub Listbox_ItemSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        EditorService.CloseDropDown()
    End Sub

End Class

''' <summary>
''' Checklist drop-down editor for site lists: it offers CurrentSitesInJobManager with the current
''' entries pre-checked and returns the checked sites.
''' </summary>
Public Class SiteGroupMembersList_Editor_cls
    Inherits UITypeEditor

    Private EditorService As IWindowsFormsEditorService

    Public Sub New()

    End Sub


    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function


    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        ' TryCast gives Nothing for a value that is not a List(Of String), and then nothing is
        ' pre-checked.
        Dim CurrentSelection = TryCast(value, List(Of String))
        Dim returnvalues As New List(Of String)

        EditorService = provider.GetService(GetType(IWindowsFormsEditorService))

        If EditorService Is Nothing Then
            Return value
        End If

        Dim CheckListBox As New CheckedListBox
        CheckListBox.CheckOnClick = True
        CheckListBox.BorderStyle = BorderStyle.None


        If SiteGroupsDef_cls.CurrentSitesInJobManager IsNot Nothing Then
            For Each site In SiteGroupsDef_cls.CurrentSitesInJobManager
                Dim CheckStatus As Boolean = False
                If Not CurrentSelection Is Nothing Then
                    ' List.Contains compares strings ordinally, so a stored member that differs
                    ' from a site only in case is shown unchecked.
                    If CurrentSelection.Contains(site) Then
                        CheckStatus = True
                    End If
                End If
                CheckListBox.Items.Add(site, CheckStatus)
            Next
        End If

        ' Blocks until the user closes the drop-down.
        EditorService.DropDownControl(CheckListBox)

        ' Only checked entries are returned, so stored members missing from
        ' CurrentSitesInJobManager are dropped; closing with nothing checked gives an empty list,
        ' not the old value.
        If CheckListBox.CheckedItems IsNot Nothing AndAlso _
            CheckListBox.CheckedItems.Count > 0 Then
            For Each checkedItem In CheckListBox.CheckedItems
                returnvalues.Add(checkedItem)
            Next
        End If

        CheckListBox.Dispose()
        ' Always a new list object, never the one passed in.
        Return returnvalues
    End Function

End Class
