' Holds the job server's on/off settings, shown in a property grid and serialized, and answers
' whether new jobs may start and whether a reboot is due. JobServerInactiv_Check tests three
' conditions in a fixed order: the YES/NO switch, then whether a marker file exists, then the
' time-schedule rules. The first condition that matches supplies the message.
' JobServerReboot_Check evaluates the same schedule text through the one shared TimeScheduler_cls
' instance, then the host's pending-reboot state. Filename placeholders are resolved through a
' shared function that callers set, which all instances use.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Xml.Serialization
Imports VALSALOR.PlmJobManager.JobServer.ClientCommunication
Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid

<Serializable()> _
<System.ComponentModel.TypeConverter(GetType(PropertySorter))>
Public Class JobServerActivControl_cls

#Region "Class Instances"
    ''' <summary>
    ''' A single scheduler instance serves both the inactive check and the reboot check. Each call
    ''' re-evaluates it against Date.Now and overwrites its result properties, so any result must be
    ''' read right after the evaluation that produced it.
    ''' </summary>
    Private Property JobServerActivControlTimeScheduler_Obj As TimeScheduler_cls = New TimeScheduler_cls("TS:03 JS.Active Control")

#End Region

#Region "properties"
    ''' <summary>
    ''' Public key under which these settings are identified.
    ''' </summary>
    Public Const ClassKey As String = "JobServerActivControlSettings"
    Private Const JSAC_Category As String = "JobServer Activ Control Settings"

    ''' <summary>Func who is performing the GitterVariableReplacement for GetterVariables into plain Text</summary>
    Public Shared Property GitterVarReplaceInTextStringFunc As Func(Of String, String)

    ''' <summary>
    ''' PropertyOrder values sort the grid through the PropertySorter converter on the class. The
    ''' category and display-name attributes group and label the entries.
    ''' </summary>
    <PropertyOrder(100)>
    <Category(JSAC_Category)>
    <DisplayName("1.0 - JobServer Activ: YES/NO")>
    <Description(
        "Defines if JobServer is activ or not (default is YES)" & vbCrLf &
        "YES: new jobs will be executed and TaskSheduler scripts will be executed" & vbCrLf &
        "NO.: NO new jobs will be executed and NO TaskSheduler scripts will be executed")>
    Public Property JobServerActiv As JobServerActivEnum = JobServerActivEnum.YES
    Public Enum JobServerActivEnum
        YES
        NO
    End Enum

    <PropertyOrder(200)>
    <Category(JSAC_Category)>
    <DisplayName("2.0 - Inactiv if File Exists")>
    <Description("Defines a file name (full path), if this file exists, NO new job will be executed and NO TaskSheduler script will be executed" & vbCrLf & "You can user environment variables (%ComputerName%) and JobManager gitter variables (#00-ApplRoot_DP#) in the filename" & vbCrLf & "Default.: #Dir_DataRoot_DP_91JobControl#\JobServerIsInactive.txt" & vbCrLf & "Examples: #00-ApplRoot_DP#\JobServerIsInactiv_True.txt" & vbCrLf & "          %AppData%\JobServerIsInactiv_True.txt")>
    <Editor(GetType(JobServerActivControl_InactivIfFileExistsEditor), GetType(UITypeEditor))>
    Public Property InactivIfFileExists_File_DPNE As String = "#Dir_DataRoot_DP_91JobControl#\JobServerIsInactive.txt"

    <PropertyOrder(201)>
    <Category(JSAC_Category)>
    <DisplayName("2.1 - Inactiv if File Exists (Evaluated Filename)")>
    <Description("")>
    <XmlIgnore>
    Public ReadOnly Property InactivIfFileExists_File_DPNE_Evaluated As String
        Get
            ' Rebuilt on every read and never stored, so XmlIgnore keeps it out of serialized
            ' settings.
            Dim result As String = InactivIfFileExists_File_DPNE
            ' Environment variables are expanded before placeholder replacement. A value produced
            ' by the placeholder function is therefore not expanded again.
            result = StringEnvironValuesGet(result)
            If GitterVarReplaceInTextStringFunc IsNot Nothing Then result = GitterVarReplaceInTextStringFunc.Invoke(result)
            Return result
        End Get
    End Property

    <PropertyOrder(300)>
    <Category(JSAC_Category)>
    <DisplayName("3.0 - Inactiv by Time Sheduler")>
    <Description(
        "Defines time sheduler rules to control in which timeframe the JobServer and TaskSheduler should be inactiv, you can define multiple lines" & vbCrLf &
        "Example:" & vbCrLf &
        "[WD=1-5 TS=18:00-19:30] --> JobServer will be inactiv weekly from Monday until Friday in the time from 18:00 (6pm) to 19:30:00 (7:30pm) o'clock" & vbCrLf &
        "[WD=6-7 TS=20:00-02:00] --> JobServer will be inactiv weekly on Saturday and Sunday from 20:00 (8pm) to 02:00 (2am o'clock" & vbCrLf &
        "[TS=10.01.2025_20:00-12.01.2025_02:00] --> JobServer will be inactiv from 10.01.2025 20:00 (8pm) - 12.01.2024 02:00 (2am) o'clock" & vbCrLf &
        "[DA=05.01.2024-07.01.2024] --> JobServer will be inactiv from 05.01.2024 - 07.01.2024")>
    <Editor(GetType(System.ComponentModel.Design.MultilineStringEditor), GetType(UITypeEditor))>
    Public Property InactiveByTimeSheduler As String = ""
#End Region

#Region "Inactiv/ReBoot Methods"

#Region "Inactive Check"
    Private Function JobServerInactive_Check() As Boolean
        Dim returnvalue As Boolean = False

        If JobServerActiv = JobServerActivEnum.NO Then
            returnvalue = True
        End If

        Return returnvalue
    End Function

    Private Function InactivIfFileExists_Check() As Boolean
        Dim returnvalue As Boolean = False
        ' The evaluated name is computed twice here, once for the empty test and once for the
        ' existence test. An empty result counts as active, not as a missing file.
        If Not String.IsNullOrEmpty(InactivIfFileExists_File_DPNE_Evaluated) AndAlso
           IO.File.Exists(InactivIfFileExists_File_DPNE_Evaluated) Then
            returnvalue = True
        End If
        Return returnvalue
    End Function

    Private Function InactiveByTimeSheduler_Check() As Boolean
        Dim returnvalue As Boolean = False
        If Not String.IsNullOrEmpty(InactiveByTimeSheduler) Then
            ' Evaluates the multi-line rule text for the current moment. The validity flag read
            ' next says whether now falls inside any rule.
            JobServerActivControlTimeScheduler_Obj.ScheduleString_Valid_by_Time(Date.Now, InactiveByTimeSheduler)
            If JobServerActivControlTimeScheduler_Obj.ResultScheduldeDateTimeIsValid Then Return True
        End If
        Return returnvalue
    End Function

    Private Function RebootByTimeSheduler_Check() As Boolean
        Dim returnvalue As Boolean = False
        If Not String.IsNullOrEmpty(InactiveByTimeSheduler) Then
            ' Runs the same evaluation as the inactive check on the same InactiveByTimeSheduler
            ' text. Only the RebootDo flag it leaves on JobClientControl_Obj is used.
            JobServerActivControlTimeScheduler_Obj.ScheduleString_Valid_by_Time(Date.Now, InactiveByTimeSheduler)
            If JobServerActivControlTimeScheduler_Obj.JobClientControl_Obj.RebootDo Then Return True
        End If
        Return returnvalue
    End Function

#End Region

    Public Function JobServerInactiv_Check(ByRef ResultMsg_pr As String) As Boolean
        ' Precedence is switch, then file, then schedule. Only the first match writes
        ' ResultMsg_pr, and a False result leaves the caller's string unchanged.
        Dim msgheader As String = $"JobServer is inactiv (at:{DateTimeFormat(Now)})"

        If JobServerInactive_Check() Then
            ResultMsg_pr = $"{msgheader} because [JobServer Activ Control - JobServer Activ = {JobServerActiv.ToString}]!"
            Return True
        ElseIf InactivIfFileExists_Check() Then
            ResultMsg_pr = $"{msgheader} because file:{InactivIfFileExists_File_DPNE_Evaluated} exists!"
            Return True
        ElseIf InactiveByTimeSheduler_Check() Then
            ' ScheduleSegmentLastAnalysed is valid only because InactiveByTimeSheduler_Check has
            ' just run in the condition above.
            ResultMsg_pr = $"{msgheader} by Scheduler def:{JobServerActivControlTimeScheduler_Obj.ScheduleSegmentLastAnalysed}!"
            Return True
        End If

        Return False

    End Function


    Public Function JobServerReboot_Check(ByRef ResultMsg_p As String) As Boolean
        If RebootByTimeSheduler_Check() Then
            ' Splitting on the CR and LF characters and joining with "" puts all rule lines on one
            ' line. For example, "[A]" CRLF "[B]" becomes "[A][B]", because the empty piece
            ' between CR and LF adds nothing.
            ResultMsg_p = $"JobServer Reboot by defined time sheduler {String.Join("", InactiveByTimeSheduler.Split(vbCrLf.ToCharArray))}!"
            Return True
        ElseIf HostInfo_cls.CheckIfRebootIsRequired() AndAlso JobServerCheckPendingReboot Then
            ResultMsg_p = $"JobServer is on PendingReboot because of WinUpdate"
            Return True
        End If
        Return False
    End Function

    <PropertyOrder(400)>
    <Category(JSAC_Category)>
    <DisplayName("4.0 - JobServer - Check Pending Reboot: True/False")>
    <Description(
        "Checks if Reboot is required on JobServer and if reboot is necessery (default is True)" & vbCrLf &
        "YES: Checking if reboot is required for example for a windows-update -> if yes, no new jobs will be executed and JobServer will reboot after all running jobs are finished" & vbCrLf &
        "NO.: No automatic reboot when computer is on PendingReboot")>
    Public Property JobServerCheckPendingReboot As Boolean = True

    <PropertyOrder(401)>
    <Category(JSAC_Category)>
    <DisplayName("4.1 - JobClient - Check Pending Reboot: True/False")>
    <Description(
        "Checks if Reboot is required on JobClients and if reboot is necessery (default is True)" & vbCrLf &
        "To activate the automatic reboot -> Activate C.Reboot.OnPend for the JobComputer (default is True)")>
    Public Property JobClientCheckPendingReboot As Boolean = True

    ''' <summary>
    ''' The answer depends only on the JobClientCheckPendingReboot setting; no client state is
    ''' queried here.
    ''' </summary>
    Public Function JobClientReboot_Check() As Boolean
        If JobClientCheckPendingReboot Then
            Return True
        End If

        Return False
    End Function

#End Region

End Class
