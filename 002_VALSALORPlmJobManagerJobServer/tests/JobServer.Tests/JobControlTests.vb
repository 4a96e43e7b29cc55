Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.ClientCommunication
Imports Xunit

''' <summary>
''' Job control status rules in the job folders, error rates, and the job server's active control
''' (switch, marker file, time windows, reboot). The tests that set the shared
''' GitterVarReplaceInTextStringFunc or the pending-reboot registry key are all in this class.
''' </summary>
Public Class JobControlTests

    ''' <summary>
    ''' This registry key marks a pending Windows Update reboot. The second test creates it under
    ''' HKEY_LOCAL_MACHINE and removes it again.
    ''' </summary>
    Private Const RebootRequiredKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\WindowsUpdate\Auto Update\RebootRequired"

    <Fact>
    Public Sub JobControlActiveStatusList_CollectedFromJobFolders()
        ' The layout is a root holding Job1 (readable), Job2 (a truncated file) and Job3\Step1
        ' (two levels deep). Only the root and its direct job folders are scanned.
        Dim root = TestSupport.NewTempDir()
        Dim job1 = Directory.CreateDirectory(Path.Combine(root, "Job1"))
        Dim job2 = Directory.CreateDirectory(Path.Combine(root, "Job2"))
        Dim deep = Directory.CreateDirectory(Path.Combine(root, "Job3", "Step1"))

        Dim info As New JobProcessInfo(Process.GetCurrentProcess, "Export")
        ' The rule's name is a semicolon list with wildcards and %ComputerName%. The expected info
        ' text shows that the variable is expanded to this machine's name when the rule is read
        ' back.
        info.JobControlActiveStatusList.Add(New JobControlActivStatus_cls(JobControlActivStatusTypeEnum.JobComputer, "plmhost-01;%ComputerName%;jf-*", JobControlActivStatusEnum.Inactiv, "maintenance", "Export"))
        info.WriteToFile(job1)
        Dim rootInfo As New JobProcessInfo With {.JobPacketName = "Import"}
        rootInfo.JobControlActiveStatusList.Add(New JobControlActivStatus_cls(JobControlActivStatusTypeEnum.JobGroup, "Grp", JobControlActivStatusEnum.Activ, "") With {.RuleName = "groups"})
        rootInfo.WriteToFile(Path.Combine(root, JobProcessInfo.JobProcessInfo_NE))
        ' This XML is cut off, so the file exists but cannot be read.
        File.WriteAllText(Path.Combine(job2.FullName, JobProcessInfo.JobProcessInfo_NE), "<JobProcessInfo><JobPacketName>half")
        info.WriteToFile(deep)

        Dim loaded = JobProcessInfo.LoadFromFile(job1)
        Assert.Equal(Process.GetCurrentProcess.Id, loaded.ProcessID)
        Assert.Equal(info.ProcessStartTime, loaded.ProcessStartTime)
        Assert.Equal("Export", loaded.JobPacketName)
        ' Both an unreadable file and a missing folder give Nothing, not an exception.
        Assert.Null(JobProcessInfo.LoadFromFile(job2))
        Assert.Null(JobProcessInfo.LoadFromFile(New DirectoryInfo(Path.Combine(root, "Job4"))))

        ' The root and its job folders, not deeper; the unreadable file is skipped.
        Dim rules = JobProcessInfo.JobControlActiveStatusListFromJobProcessInfoFilesGet(root)
        ' The root's rule comes first, then the job folders' rules. Job2 is skipped and Job3\Step1
        ' is too deep to be read.
        Assert.Equal({"groups", ""}, rules.Select(Function(r) r.RuleName).ToArray)
        Assert.Empty(JobProcessInfo.JobControlActiveStatusListFromJobProcessInfoFilesGet(Path.Combine(root, "Job4")))

        ' The computer rule read back applies to this host, and tells when and why.
        Dim hostRule = rules.Single(Function(r) r.LikeName(Environment.MachineName))
        Assert.Equal("Export", hostRule.JobPacketName)
        Dim at = Now.AddMinutes(-5)
        ' Each line is padded with dots to the same label width. The trailing empty entry comes
        ' from the newline that ends the last line.
        Assert.Equal({$"Deactivated at....: {at:dd.MM.yyyy HH:mm:ss}",
                      "Job Client........: plmhost-01",
                      "Job Packet........: Export",
                      $"JobCtrlActiv Rule.: Type:[JobComputer] Name:[plmhost-01;{Environment.MachineName};jf-*] Status:[Inactiv]",
                      "Description.......: maintenance", ""},
                     hostRule.InfoStringGet("plmhost-01", at).Split({Environment.NewLine}, StringSplitOptions.None))
    End Sub

    <Fact>
    Public Sub JobControlActivStatus_NameRulesAndErrorRate()
        ' Names are a semicolon list of wildcard patterns; the empty middle entry matches nothing.
        Dim computers As New JobControlActivStatus_cls(JobControlActivStatusTypeEnum.JobComputer, "plmhost-0?;;JF-*", JobControlActivStatusEnum.Inactiv, "night")
        ' Matching ignores case: "PLMHOST-03" fits "plmhost-0?" and "jf-node3" fits "JF-*".
        Assert.True(computers.LikeName("PLMHOST-03"))
        Assert.True(computers.LikeName("jf-node3"))
        Assert.False(computers.LikeName("plmhost-10"))
        ' Patterns must match from the start of the name, so "main-jf-1" does not fit "JF-*".
        Assert.False(computers.LikeName("main-jf-1"))
        Assert.False(New JobControlActivStatus_cls With {.Name = ""}.LikeName(""))
        Assert.Equal("Type:[JobComputer] Name:[plmhost-0?;;JF-*] Status:[Inactiv] Description:[night]", computers.ToString)
        ' With no status set, the first label lacks the "Deactivated" prefix.
        Assert.StartsWith(" at...............: ", New JobControlActivStatus_cls().InfoStringGet("h", Now))

        ' A job group also matches by the end of the name.
        Dim groups As New JobControlActivStatus_cls(JobControlActivStatusTypeEnum.JobGroup, "Grp", JobControlActivStatusEnum.Activ, "")
        ' For a JobGroup rule, a name that ends with the rule's name also matches; a Site rule
        ' with the same name does not.
        Assert.True(groups.LikeName("MainGrp"))
        Assert.False(New JobControlActivStatus_cls(JobControlActivStatusTypeEnum.Site, "Grp", JobControlActivStatusEnum.Activ, "").LikeName("MainGrp"))

        ' Truncated or empty XML gives Nothing.
        Assert.Null(JobProcessInfo.LoadFromXmlString("<JobProcessInfo"))
        Assert.Null(JobProcessInfo.LoadFromXmlString(""))

        Dim count As New JobControlErrorCount_cls
        ' With nothing processed the rate is 0, even when errors are counted.
        Assert.Equal(0.0, count.ErrorRate)
        count.ErrorCountN = 3
        Assert.Equal(0.0, count.ErrorRate)
        count.ProcessedObjectsN = 40
        ' 3 errors out of 40 processed gives 3/40*100 = 7.5 percent.
        Assert.Equal(7.5, count.ErrorRate)
        count.ErrorCountN = 1
        count.ProcessedObjectsN = 3
        ' 1 out of 3 gives 33.333…, which is expected rounded to two decimals.
        Assert.Equal(33.33, count.ErrorRate)
        count.ResetToDefault()
        Assert.Equal("Processed N: 0 // Error N: 0 // Error Rate: 0%", count.ToString)
    End Sub

    ''' <summary>
    ''' A schedule rule of the "[TS=dd.MM.yyyy_HH:mm-dd.MM.yyyy_HH:mm]" form, hours from now.
    ''' </summary>
    Private Shared Function SpanRule(fromHours As Integer, toHours As Integer, Optional extra As String = "") As String
        ' The invariant culture keeps the dots and the colon, so TimeScheduler_cls parses the
        ' rule. Minutes are the finest unit, so the span edges are cut to the minute.
        Return $"[TS={Now.AddHours(fromHours).ToString("dd.MM.yyyy_HH:mm", CultureInfo.InvariantCulture)}-{Now.AddHours(toHours).ToString("dd.MM.yyyy_HH:mm", CultureInfo.InvariantCulture)}{extra}]"
    End Function

    <Fact>
    Public Sub JobServerInactiv_Check_SwitchMarkerFileAndSchedule()
        Dim dir = TestSupport.NewTempDir()
        ' GitterVarReplaceInTextStringFunc is shared state. It is swapped here and restored in
        ' Finally so that other tests see the original.
        Dim previousFunc = JobServerActivControl_cls.GitterVarReplaceInTextStringFunc
        JobServerActivControl_cls.GitterVarReplaceInTextStringFunc = Function(s) s.Replace("#Dir_DataRoot_DP_91JobControl#", dir)
        Try
            Dim control As New JobServerActivControl_cls
            ' The #...# placeholder is resolved by the swapped function and %UserName% by the
            ' environment. The evaluated path asserted below shows both.
            control.InactivIfFileExists_File_DPNE = "#Dir_DataRoot_DP_91JobControl#\%UserName%_JobServerIsInactive.txt"
            Dim marker = Path.Combine(dir, Environment.UserName & "_JobServerIsInactive.txt")
            Dim msg = "unchanged"

            ' While the server is active, the message argument is left as it was.
            Assert.False(control.JobServerInactiv_Check(msg))
            Assert.Equal("unchanged", msg)

            File.WriteAllLines(marker, {"JobServer is inactive", "set by test"})
            ' The marker file's existence alone makes the server inactive; its content does not
            ' matter.
            Assert.True(control.JobServerInactiv_Check(msg))
            Assert.Equal(dir & "\" & Environment.UserName & "_JobServerIsInactive.txt", control.InactivIfFileExists_File_DPNE_Evaluated)
            Assert.Matches("^JobServer is inactiv \(at:.+\) because file:" & Regex.Escape(control.InactivIfFileExists_File_DPNE_Evaluated) & " exists!$", msg)

            control.JobServerActiv = JobServerActivControl_cls.JobServerActivEnum.NO
            ' The marker still exists here, yet the message names the switch, so a switch set to
            ' NO is reported instead of the file.
            Assert.True(control.JobServerInactiv_Check(msg))
            Assert.EndsWith("because [JobServer Activ Control - JobServer Activ = NO]!", msg)

            control.JobServerActiv = JobServerActivControl_cls.JobServerActivEnum.YES
            File.Delete(marker)
            Dim day = Now.AddDays(-1).ToString("dd.MM.yyyy", CultureInfo.InvariantCulture)
            Dim yesterday = $"[DA={day}-{day}]"
            Dim now1h = SpanRule(-1, 1)
            ' The rules are tested in order. Yesterday's DA rule fails, and the message names the
            ' span around now as the rule that matched.
            control.InactiveByTimeSheduler = yesterday & vbCrLf & now1h
            Assert.True(control.JobServerInactiv_Check(msg))
            Assert.EndsWith($"by Scheduler def:{now1h}!", msg)

            ' Neither the future span nor yesterday matches, so the server counts as active and
            ' the message stays unchanged.
            control.InactiveByTimeSheduler = SpanRule(1, 2) & vbCrLf & yesterday
            msg = "unchanged"
            Assert.False(control.JobServerInactiv_Check(msg))
            Assert.Equal("unchanged", msg)
        Finally
            JobServerActivControl_cls.GitterVarReplaceInTextStringFunc = previousFunc
        End Try
    End Sub

    <Fact>
    Public Sub JobServerReboot_Check_ScheduleAndPendingReboot()
        Dim control As New JobServerActivControl_cls
        Dim msg = ""
        ' Both rules ask for a reboot, but only the span around now matches the current time.
        Dim later = SpanRule(1, 2, " RB=YES")
        Dim now1h = SpanRule(-1, 1, " RB=YES")
        control.InactiveByTimeSheduler = later & vbCrLf & now1h
        Assert.True(control.JobServerReboot_Check(msg))
        ' The expected message carries both rule texts joined without a separator.
        Assert.Equal($"JobServer Reboot by defined time sheduler {later}{now1h}!", msg)
        ' The rule that matches has no RB token, and the later RB=YES rule does not match, so no
        ' reboot is asked for.
        control.InactiveByTimeSheduler = SpanRule(-1, 1) & vbCrLf & SpanRule(1, 2, " RB=YES")
        Assert.False(control.JobServerReboot_Check(msg))

        ' Windows Update's pending-reboot flag, set in the registry for this test only.
        Dim parts = RebootRequiredKey.Split("\"c)
        ' This finds the shortest part of the key path that does not exist yet, so cleanup deletes
        ' only what the test created. If the whole path already exists, First throws.
        Dim firstCreated = Enumerable.Range(1, parts.Length).Select(Function(n) String.Join("\", parts.Take(n))).First(
            Function(k)
                Using key = Registry.LocalMachine.OpenSubKey(k)
                    Return key Is Nothing
                End Using
            End Function)
        ' Creating the full key is enough to stand for a pending reboot; no values are written.
        Registry.LocalMachine.CreateSubKey(RebootRequiredKey).Dispose()
        Try
            Assert.True(control.JobServerReboot_Check(msg))
            Assert.Equal("JobServer is on PendingReboot because of WinUpdate", msg)
            ' With JobServerCheckPendingReboot off, the registry flag is ignored, and no schedule
            ' rule asks for a reboot.
            control.JobServerCheckPendingReboot = False
            Assert.False(control.JobServerReboot_Check(msg))
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(firstCreated)
        End Try
        control.JobServerCheckPendingReboot = True
        ' With the key gone again, the check is back on and finds no pending reboot.
        Assert.False(control.JobServerReboot_Check(msg))
    End Sub

End Class
