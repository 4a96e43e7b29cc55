' Holds the access rules and turns the rule that matches the current OS user into a SQL IN
' condition on [ObjectGroup]. GroupFilterForWhereSQLGet calls GroupFilterGet, which takes the
' group filter of the first OS rule that matches Environment.UserName. UserRuleGetByUserName walks
' the rules in list order and returns the first match, or a blank rule when there is none.
' UserAccessRulesEditor edits the rules in a modal collection dialog and builds a new rule set
' only when the dialog returns OK.
Option Compare Text
Imports System.ComponentModel
Imports System.Drawing.Design
Imports VALSALOR.Tools

<Serializable()>
Public Class UserAccessRules

#Region "General Properties"

    ''' <summary>
    ''' Rule order matters, because matching returns the first rule that fits.
    ''' </summary>
    Private _Rules As List(Of UserAccessRule)

#End Region '"General Properties"

#Region "Constructors Region"

    Public Sub New()
        Rules = New List(Of UserAccessRule)
    End Sub

#End Region 'Constructors Region

#Region "Properties Region"

    Property Rules() As List(Of UserAccessRule)
        Get
            Return _Rules
        End Get
        Set(ByVal value As List(Of UserAccessRule))
            _Rules = value
        End Set
    End Property

#End Region 'Properties Region

#Region "Methods Region"

    ''' <summary>
    ''' Checks only rules whose UserNameFrom equals the given source and whose UserNames is set, and
    ''' returns on the first pattern that is * or that matches. For user1 with the patterns "adm*"
    ''' and "u*", "adm*" fails and "u*" matches, so that rule is returned.
    ''' </summary>
    Private Function UserRuleGetByUserName(ByVal userName_p As String, ByVal UserNameFrom As UserNameFromEnum) As UserAccessRule
        Dim match = False

        For Each rule In Rules

            If rule.UserNameFrom = UserNameFrom AndAlso rule.UserNames IsNot Nothing Then

                For Each MyUserName In rule.UserNames

                    ' String.Equals compares ordinally, so only the exact text * returns the rule
                    ' without a Like test.
                    If MyUserName.Equals("*") = True Then
                        'All user are set to this rule
                        Return rule

                    Else

                        ' if username starts with % and ends with % -> the username should be a environment variable -> should get the value
                        If MyUserName.StartsWith("%") = True And MyUserName.EndsWith("%") = True Then
                            MyUserName = JF_ToolsString.StringEnvironValuesGet(MyUserName)
                        End If

                        ' Both sides are upper-cased, so the Like pattern matches regardless of
                        ' case.
                        match = userName_p.ToUpper() Like MyUserName.ToUpper()
                        If match = True Then
                            'user name matches the rule
                            Return rule
                        End If

                    End If

                Next
            End If
        Next

        ' When nothing matches, the caller gets a new rule whose GroupFilterOS is empty, not
        ' Nothing.
        Return New UserAccessRule

    End Function


    Private Function UserRuleGetByOSUserName(ByVal userName_p As String, ByVal UserNameFrom As UserNameFromEnum) As UserAccessRule
        ' Both parameters are ignored: it always matches Environment.UserName against the OS
        ' rules.
        Return UserRuleGetByUserName(Environment.UserName, UserNameFromEnum.OS)
    End Function


    Private Function GroupFilterGetByOSUserName() As String
        Dim OSRule = UserRuleGetByUserName(Environment.UserName, UserNameFromEnum.OS)
        ' Trim removes leading and trailing semicolons, so ";g1;g2;" becomes "g1;g2".
        Return OSRule.GroupFilterOS.Trim(";")
    End Function

    Function GroupFilterGet() As String
        Dim OSgroups = GroupFilterGetByOSUserName()
        ' TCgroups is always empty, so "g1;g2" is joined to "g1;g2;" and trimmed back to "g1;g2".
        Dim TCgroups = "".Trim(";")
        Return String.Join(";", {OSgroups, TCgroups}).Trim(";")
    End Function

    ''' <summary>
    ''' ready for Placement in WhereClause
    ''' </summary>
    ''' <returns>ready for Placement in WhereClause</returns>
    ''' <remarks>can be used for User_Access_Rules -> GroupFilter</remarks>
    Function GroupFilterForWhereSQLGet() As String
        ' For the filter "g1;o'x" the loop builds ",'g1','o''x'" and the result is [ObjectGroup]
        ' IN ('g1','o''x'). An empty filter returns an empty string, and an empty segment, as in
        ' "g1;;g2", becomes ''.
        Dim groupFilter = GroupFilterGet()
        Dim returnString = ""
        If (Not String.IsNullOrEmpty(groupFilter)) Then

            Dim groups() = groupFilter.Split(";")
            For Each group In groups
                ' Doubling each single quote keeps every group a valid SQL string literal.
                returnString = String.Format("{0},'{1}'", returnString, group.Replace("'", "''"))
            Next

            ' Trim(",") drops the leading comma that the loop places before the first literal.
            returnString = String.Format("[ObjectGroup] IN ({0})", returnString.Trim(","))
        End If
        Return returnString
    End Function


    Public Overrides Function ToString() As String
        Return String.Format("{0} User Access Rules defined", Rules.Count)
    End Function

#End Region 'Methods Region

End Class

''' <summary>
''' A modal property grid editor for a UserAccessRules value, edited through a collection dialog.
''' </summary>
Public Class UserAccessRulesEditor
    Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        Dim result As New UserAccessRules

        ' The dialog works on the object JF_Tools.CloneObject returns, and only the OK branch
        ' builds a new UserAccessRules from it.
        Dim rulesCopy As UserAccessRules = CType(JF_Tools.CloneObject(value), UserAccessRules)

        Dim collEditor As New JFCollectionEditor.JFCollectionEditorForm

        collEditor.JFCollectionEditorInitialize(Of UserAccessRule)(rulesCopy.Rules,
                                                                         ".xml", Nothing, "", True, True, False)

        Dim newValueList As Object

        If collEditor.ShowDialog() = DialogResult.OK Then
            newValueList = collEditor.ValueGet
            ' The rule list starts empty, so the result holds exactly the items the dialog
            ' returned.
            result.Rules.AddRange(newValueList)
        Else
            ' On Cancel the incoming object itself is handed back.
            result = value
        End If

        collEditor.Dispose()

        ' The base UITypeEditor.EditValue returns the value it is given, here result.
        Return MyBase.EditValue(context, provider, result)

    End Function

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        ' Modal style gives the grid an ellipsis button that opens EditValue.
        Return UITypeEditorEditStyle.Modal
    End Function

End Class
