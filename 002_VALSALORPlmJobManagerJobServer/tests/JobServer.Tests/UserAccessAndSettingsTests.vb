Imports System.IO
Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

''' <summary>
''' UserSettings is shared state of the process: only this class uses it.
''' </summary>
Public Class UserAccessAndSettingsTests

    ''' <summary>
    ''' Job 4: the group filter the current OS user gets from the access rules, and as a WHERE part.
    ''' </summary>
    <Fact>
    Public Sub UserAccessRules_GiveGroupFilterOfCurrentOsUser()
        Dim rules As New UserAccessRules
        rules.Rules.Add(New UserAccessRule With {.GroupFilterOS = "no user names"})
        rules.Rules.Add(New UserAccessRule With {.UserNameFrom = UserNameFromEnum.TeamCenter_NOT_yet_implemented, .UserNames = {"*"}, .GroupFilterOS = "tc"})
        rules.Rules.Add(New UserAccessRule With {.UserNames = {"nobody-else", Environment.UserName.ToUpper}, .GroupFilterOS = ";Design;O'Neil;"})
        rules.Rules.Add(New UserAccessRule With {.UserNames = {"*"}, .GroupFilterOS = "all"})
        Assert.Equal("Design;O'Neil", rules.GroupFilterGet())
        Assert.Equal("[ObjectGroup] IN ('Design','O''Neil')", rules.GroupFilterForWhereSQLGet())

        rules.Rules.RemoveRange(2, 2)
        rules.Rules.Add(New UserAccessRule With {.UserNames = {"nobody-else"}, .GroupFilterOS = "x"})
        Assert.Equal("", rules.GroupFilterGet())
        Assert.Equal("", rules.GroupFilterForWhereSQLGet())
    End Sub

    ''' <summary>
    ''' Job 4: user settings are read and set, saved by the timer to their file, and found again by a
    ''' new Initialize.
    ''' </summary>
    <Fact>
    Public Sub UserSettings_AreSavedByTimer_AndReadBackByNewInitialize()
        Dim file_DPNE = Path.Combine(NewTempDir(), "user.settings.xml")
        UserSettings.Initialize(file_DPNE)
        Assert.Equal("none", UserSettings.GetValueString("LastFilter", "none"))
        Dim lastRun = Now.AddDays(-2)

        UserSettings.SetValue("LastFilter", "PS:P.3" & vbCrLf & "O.Types:UGMASTER")
        UserSettings.SetValue("TopN", 250)
        UserSettings.SetValue("ShowAll", "-1")
        UserSettings.SetValue("LastRun", lastRun)

        Dim deadline = Now.AddSeconds(20)
        While Not (File.Exists(file_DPNE) AndAlso File.ReadAllText(file_DPNE).Contains("LastRun")) AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        End While
        UserSettings.Initialize(file_DPNE)
        Assert.Equal("PS:P.3" & vbCrLf & "O.Types:UGMASTER", UserSettings.GetValueString("LastFilter"))
        Assert.Equal(250, UserSettings.GetValueInt("TopN"))
        Assert.True(UserSettings.GetValueBool("ShowAll"))
        Assert.Equal(lastRun, UserSettings.GetValueDate("LastRun"))
        Assert.Equal(7, UserSettings.GetValueInt("LastFilter", 7))

        ' A file caught half written is not overwritten by the next save.
        Dim halfWritten = File.ReadAllText(file_DPNE).Substring(0, 80)
        File.WriteAllText(file_DPNE, halfWritten)
        UserSettings.Initialize(file_DPNE)
        UserSettings.SetValue("TopN", 300)
        Threading.Thread.Sleep(2500)
        Assert.Equal(halfWritten, File.ReadAllText(file_DPNE))
    End Sub

End Class
