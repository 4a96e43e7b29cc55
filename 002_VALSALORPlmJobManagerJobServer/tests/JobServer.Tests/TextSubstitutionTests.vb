Imports System.IO
Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

Public Class TextSubstitutionTests

    ''' <summary>
    ''' A row of the object list as the open-file rules get it.
    ''' </summary>
    Public Class ObjectRow
        Public Property ItemId As String = "4711"
        Public Property Rev As String = "A"
        Public Property ObjectType As String = "UGMASTER"
        Public Property ObjectTypeEmptyRel As String = "UGMASTER.spec"
        Public Property Note As String = Nothing
    End Class

    Private Shared Function ItemRevVariable() As CustomVariable_cls
        Dim variable As New CustomVariable_cls With {.Name = "ItemRev", .Input = "#ItemId#/#rev#"}
        variable.ReplacingRules.Rules.Add(New ReplacingRule_cls With {.Search = "/", .Replace = "_"})
        variable.ReplacingRules.Rules.Add(New ReplacingRule_cls With {.Type = ReplacingRuleType.RegEx_Replace, .Search = "(.*)_(.*)", .Replace = "Item $1 Rev $2"})
        Return variable
    End Function

    ''' <summary>
    ''' Job 7: the rule for an object's site and type is found, its arguments get the custom
    ''' variables and the object's #Property# values, and its program is started with them.
    ''' </summary>
    <Fact>
    Public Sub OpenFileRule_IsFound_AndStartsProgramWithSubstitutedArguments()
        Dim out_DPNE = Path.Combine(NewTempDir(), "opened.txt")
        Dim rules As New OpenFileRules
        rules.Rules.Add(New OpenFileRule With {.RuleName = "off", .Active = False, .ObjectTypes = {"*"}})
        rules.Rules.Add(New OpenFileRule With {.RuleName = "nx", .SiteIDs = {"tc10", "tc20"}, .ObjectTypes = {".tif", "UG*"},
                                               .Program_DPNE = "/bin/sh",
                                               .Arguments = $"-c ""echo #ItemRev# #ObjectType# [#Note#] > '{out_DPNE}'"""})
        rules.Rules.Add(New OpenFileRule With {.RuleName = "any", .ObjectTypes = {"*"}})
        rules.Rules(1).CustomVariables.Variables.Add(ItemRevVariable())

        Assert.Equal("any", rules.OpenFileRuleByObjectTypeGet("tc30", "UGMASTER").RuleName)
        Assert.Null(New OpenFileRules With {.Rules = {rules.Rules(1)}.ToList}.OpenFileRuleByObjectTypeGet("tc30", "UGMASTER"))
        Dim rule = rules.OpenFileRuleByObjectTypeGet("TC20", "ugmaster")
        Assert.Equal("nx", rule.RuleName)

        rule.OpenFileExecute("@DB/4711/A/UGMASTER/x", New ObjectRow, New Jf.InfoSys.JF_InfoSys)
        Dim deadline = Now.AddSeconds(20)
        While Not (File.Exists(out_DPNE) AndAlso File.ReadAllText(out_DPNE).EndsWith(vbLf)) AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal("Item 4711 Rev A UGMASTER.spec []" & vbLf, File.ReadAllText(out_DPNE))

        ' A program that cannot start is reported, not thrown.
        Dim missing As New OpenFileRule With {.Program_DPNE = Path.Combine(NewTempDir(), "no-such-viewer")}
        missing.OpenFileExecute("@FS/x.prt", New ObjectRow, New Jf.InfoSys.JF_InfoSys)
    End Sub

    ''' <summary>
    ''' Variables run in list order, so a later one fills in what an earlier one brought in; text
    ''' without a variable stays as it is.
    ''' </summary>
    <Fact>
    Public Sub CustomVariables_ReplaceInOrder_AndLeaveOtherTextAlone()
        Dim variables As New CustomVariables_cls
        variables.Variables.Add(New CustomVariable_cls With {.Name = "#Title#", .Input = "#ItemRev# (#ITEMID#)"})
        variables.Variables.Add(ItemRevVariable())
        Assert.Equal("Item 4711 Rev A (4711)", variables.CustomVarReplace("#Title#", New ObjectRow))
        Assert.Equal("no variables", variables.CustomVarReplace("no variables", New ObjectRow))

        ' A variable or a String_Replace rule just added in the editor, still without a name or
        ' search text, changes nothing.
        variables.Variables.Add(New CustomVariable_cls)
        variables.Variables(1).ReplacingRules.Rules.Add(New ReplacingRule_cls)
        Assert.Equal("Item 4711 Rev A (4711)", variables.CustomVarReplace("#Title#", New ObjectRow))
    End Sub

End Class
