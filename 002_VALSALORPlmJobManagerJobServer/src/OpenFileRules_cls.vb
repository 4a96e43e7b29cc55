' Defines configurable rules for opening files with an external program. A rule list picks the
' first active rule whose site IDs and object-type patterns match, and that rule builds a command
' line and starts the program. Placeholders in the arguments are expanded in two passes: first the
' custom variables, then #PropertyName# tokens filled from the public properties of the object
' being opened. A modal property-grid editor edits a cloned copy of the rule list, so cancelling
' leaves the original list as it was.
Option Compare Text

Imports System.ComponentModel
Imports VALSALOR.Tools

<Serializable>
Public Class OpenFileRule
    Const Cat01 = "Open File Rule"

    <Category(Cat01), DisplayName("01 - Rule Name")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(10)>
    <Description("defines the name of current Open File Rule")>
    Public Property RuleName As String = ""

    <Category(Cat01), DisplayName("02 - Rule is activ")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(20)>
    <Description("defines if the current rule is activ or inactiv")>
    Public Property Active As Boolean = True

    ''' <summary>
    ''' The default "*" makes a new rule match every site ID in FromSiteIDMatches.
    ''' </summary>
    <Category(Cat01), DisplayName("03 - Site ID's")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(30)>
    <Description("defines the site ID's where this 'file open' rule is valid for" & vbCrLf &
                "multipple site id's can be defined (1 per line)" & vbCrLf &
                "* means that this rule is valid for all site id's, defined in JobManager" & vbCrLf &
                "Example:" & vbCrLf &
                "tc10" & vbCrLf &
                "tc11")>
    Public Property SiteIDs As String() = {"*"}

    ''' <summary>
    ''' There is no default here: while ObjectTypes is Nothing, the rule never matches any object
    ''' type.
    ''' </summary>
    <Category(Cat01), DisplayName("04 - Object Types")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(40)>
    <Description("defines the object types where this 'file open' rule is valid for" & vbCrLf &
                "multipple object types can be defined (1 per line)" & vbCrLf &
                "* means that this rule is valid for all object types" & vbCrLf &
                "Example:" & vbCrLf &
                "UGMASTER" & vbCrLf &
                ".tif" & vbCrLf &
                "UG*")>
    Public Property ObjectTypes As String()

    <Category(Cat01), DisplayName("05 - Program DPNE")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(50)>
    <Description("defines the program that should be executed" & vbCrLf &
                 "Example:" & vbCrLf &
                 "C:\windows\system32\notepad.exe")>
    Public Property Program_DPNE As String

    <Category(Cat01), DisplayName("06 - Arguments")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(60)>
    <Description("defines the arguments that are valid for the programm" & vbCrLf &
                "hint: gitter variables can be set for the current object" & vbCrLf &
                "      all properties of class Datasets_and_Irs_cls are allowed" & vbCrLf &
                "      check list box for all available gitter variables" & vbCrLf &
                "hint: you can define custom variables (at 07 - Custom Variables) and use them here as arguments" & vbCrLf &
                "Example: -arg1 abc -arg2 #ObjectPuid# #CustomVar1#")>
    <Editor(GetType(PropertyGitterVar_Append_cls), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Arguments As String = ""

    <Category(Cat01), DisplayName("07 - Custom Variables")>
    <VALSALOR.Tools.OrderedPropertyGrid.PropertyOrderAttribute(70)>
    <Description("defines custom variables, that can be used in '06 - Arguments'")>
    <Editor(GetType(CustomVariablesEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property CustomVariables As CustomVariables_cls = New CustomVariables_cls

    Public Overrides Function ToString() As String
        Return String.Format("Rule: {0}", RuleName)
    End Function

    ''' <summary>
    ''' Custom variables are replaced before the #Property# tokens. Any such tokens left in the text
    ''' after that step, including ones brought in by custom variable values, are then filled by
    ''' GitterVarReplace.
    ''' </summary>
    Public Sub OpenFileExecute(cliName_p As String, ByVal DsIr_Obj_p As Object, ByRef InfoSys_p As Jf.InfoSys.JF_InfoSys)
        Dim Arguments_str = Arguments
        Arguments_str = CustomVariables.CustomVarReplace(Arguments_str, DsIr_Obj_p)
        Arguments_str = GitterVarReplace(Arguments_str, DsIr_Obj_p)

        InfoSys_p.PrintTrennStrich(1)
        InfoSys_p.PrintObject("Open File via Rule", RuleName, True)
        InfoSys_p.PrintObject("Execute", String.Format("{0} {1}", Program_DPNE, Arguments_str), True)
        Try
            ' If the program cannot be started, the exception is printed to the info output and is
            ' not passed on to the caller.
            Process.Start(Program_DPNE, Arguments_str)
        Catch ex As Exception
            InfoSys_p.PrintInfoLine(JF_ErrHandler_cls.MyAppl_ExToStr(JF_ErrHandler_cls.Appl_ErrMsg_Enum.Error, ex, "open file:" & cliName_p))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every #PropertyName# token with the value of that public property of the object,
    ''' ignoring case. For example, if ObjectPuid is "abc", then "-p #objectpuid#" becomes "-p abc".
    ''' </summary>
    Public Shared Function GitterVarReplace(ByVal inputStr_p As String, ByVal DsIr_Obj_p As Object) As String
        For Each Item In DsIr_Obj_p.GetType.GetProperties

            Try
                Dim propName_str = Item.Name

                If propName_str.Equals("ObjectType") Then
                    ' The #ObjectType# token takes its value from the ObjectTypeEmptyRel property.
                    ' If that property does not exist, Item becomes Nothing, GetValue throws, and
                    ' the token stays as it is.
                    Item = DsIr_Obj_p.GetType.GetProperty("ObjectTypeEmptyRel")
                End If

                ' A property value of Nothing is substituted as an empty string.
                Dim propValue_str = If(Item.GetValue(DsIr_Obj_p) Is Nothing, "", Item.GetValue(DsIr_Obj_p).ToString)

                inputStr_p = CaseInsesitiveReplace(inputStr_p, "#" & propName_str & "#", propValue_str, StringComparison.CurrentCultureIgnoreCase)

            Catch ex As Exception
            End Try
        Next
        Return inputStr_p
    End Function


    ''' <summary>
    ''' Replaces every occurrence of oldValue using the given comparison. It copies the text between
    ''' matches and appends newValue in place of each match.
    ''' </summary>
    Public Shared Function CaseInsesitiveReplace(s As String, oldValue As String, newValue As String, comparisonType As StringComparison) As String
        If String.IsNullOrEmpty(s) Then Return ""
        ' With an empty oldValue, IndexOf would match at every position, so the string is returned
        ' unchanged instead.
        If String.IsNullOrEmpty(oldValue) Then Return s

        Dim sb As New System.Text.StringBuilder(Math.Min(4096, s.Length))
        Dim startIndex As Integer = 0

        While True
            Dim index As Integer = s.IndexOf(oldValue, startIndex, comparisonType)
            If index < 0 Then
                sb.Append(s, startIndex, s.Length - startIndex)
                Exit While
            End If
            sb.Append(s, startIndex, index - startIndex)
            sb.Append(newValue)

            ' The search restarts after the match, so inserted text is never rescanned. Example:
            ' with s="X#id#Y", oldValue "#ID#" and newValue "7", a match is found at index 1, so
            ' "X" and "7" are appended and startIndex becomes 5. No further match is found, so "Y"
            ' is appended and the result is "X7Y".
            startIndex = index + oldValue.Length
        End While

        Return sb.ToString()
    End Function
End Class


<Serializable>
Public Class OpenFileRules
    Public Property Rules As New List(Of OpenFileRule)

    ''' <summary>
    ''' Returns the first rule in list order that is active, matches the site, and has a matching
    ''' object-type pattern, or Nothing if no rule qualifies. ObjectType_p must not be Nothing
    ''' because ToUpper is called on it.
    ''' </summary>
    Public Function OpenFileRuleByObjectTypeGet(FromSiteID_P As String, ObjectType_p As String) As OpenFileRule
        For Each Rule_ii In Rules
            If Rule_ii.Active AndAlso FromSiteIDMatches(Rule_ii, FromSiteID_P) Then
                If Rule_ii.ObjectTypes IsNot Nothing Then
                    For Each ObjectType_Item As String In Rule_ii.ObjectTypes

                        ' Like treats *, ?, # and [ ] in the pattern as wildcards, so "UG*"
                        ' matches "UGMASTER". Or does not short-circuit, so both tests are always
                        ' evaluated.
                        If ObjectType_p.ToUpper Like ObjectType_Item.ToUpper _
                            Or ObjectType_Item.Equals("*") Then
                            Return Rule_ii
                        End If
                    Next
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' A site matches on equal IDs ignoring case, or on a "*" entry. If SiteIDs is Nothing, no site
    ''' matches.
    ''' </summary>
    Private Function FromSiteIDMatches(rule_p As OpenFileRule, fromSiteID_p As String) As Boolean

        If rule_p.SiteIDs IsNot Nothing Then
            For Each SiteID_ii In rule_p.SiteIDs
                If SiteID_ii.ToUpper.Equals(fromSiteID_p.ToUpper) Or SiteID_ii.Equals("*") Then Return True
            Next
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0} Open File Rules defined", Rules.Count)
    End Function
End Class

Public Class OpenFileRulesEditor
    Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function EditValue(context As ComponentModel.ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
        Dim Result = New OpenFileRules
        ' The dialog edits a clone of the current value, so cancelling leaves the caller's rules
        ' untouched.
        Dim CurrentValue = CType(JF_Tools.CloneObject(value), OpenFileRules)

        Dim EditorForm As New JFCollectionEditor.JFCollectionEditorForm
        EditorForm.JFCollectionEditorInitialize(Of OpenFileRule)(CurrentValue.Rules, ".xml", Nothing, "", True, True, False)
        EditorForm.Text = "Setup - Open File Rules"

        ' On OK, a new OpenFileRules object is built from the edited list. On cancel, the original
        ' value is returned.
        If EditorForm.ShowDialog() = DialogResult.OK Then
            Dim NewValue = EditorForm.ValueGet()
            Result.Rules.AddRange(NewValue)
        Else
            Result = value
        End If
        EditorForm.Dispose()
        Return MyBase.EditValue(context, provider, Result)
    End Function

    Public Overrides Function GetEditStyle(context As ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        ' Modal style makes the property grid show a button that opens the dialog.
        Return Drawing.Design.UITypeEditorEditStyle.Modal
    End Function

End Class
