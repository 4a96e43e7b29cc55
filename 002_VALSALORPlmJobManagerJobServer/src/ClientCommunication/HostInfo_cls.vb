' Holds an XML-serializable snapshot of a job client host: its name, mode, local and UTC time,
' running jobs, CPU and RAM hardware figures, load figures over five time windows, local drives
' and runtime. Each load window is a SystemLoad_cls that pairs minimum/maximum/average figures for
' CPU and for free RAM. CPUUtilizationResultGet and MemoryUsageResultGet read the 60-second,
' 5-minute and 15-minute windows and compare them against thresholds from a settings object to
' build a status and two message strings. Both methods dereference those windows and parse the
' runtime string, so all of these must be set before either is called. MemoryUsageResultGet can
' overwrite freeRamMB with the 1-minute average, so a later call starts from that average instead
' of the original reading.
#Region "imports"

Imports System.Xml.Serialization
Imports System.Linq.Expressions
Imports VALSALOR.Tools
Imports JobManagerCSLib
Imports VALSALOR.PlmJobManager.JobServer.ClientCommunication.HostInfo_cls

#End Region 'Imports

Namespace ClientCommunication

    <Serializable()>
    Partial Public Class HostInfo_cls

#Region "enum"

        ''' <summary>
        ''' ToString writes the member name through JobClientMode.ToString, so renaming a member
        ''' changes the log text.
        ''' </summary>
        Public Enum ClientMode
            Automatic
            FinishAndQuit
            FinishAndPause
            FinishAndReboot
            Test
            Pause
            Debug
            TestAndDebug
            Break
        End Enum

#End Region 'enum

#Region "Properties"

        ''' <summary>
        ''' Compared first in Equals; no other code here reads it except ToString.
        ''' </summary>
        Private HostName_lp As String

        Public Property HostName() As String
            Get
                Return HostName_lp
            End Get
            Set(ByVal Value As String)
                HostName_lp = Value
            End Set
        End Property

        Private JobClientMode_lp As ClientMode

        Public Property JobClientMode() As ClientMode
            Get
                Return JobClientMode_lp
            End Get
            Set(ByVal Value As ClientMode)
                JobClientMode_lp = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept as text: the setter writes the sortable "s" pattern (yyyy-MM-ddTHH:mm:ss), which
        ''' drops fractions of a second and any offset. Equals compares this string, so two times
        ''' that differ only below one second compare equal.
        ''' </summary>
        Private DateTimeLocal_lp As String

        Public Property DateTimeLocal() As DateTime
            Get
                Dim ReturnedValue As DateTime
                Try
                    ' Parse fails when the field was never set (Nothing) or holds unreadable text;
                    ' the catch then returns the fixed fallback below instead of throwing.
                    ReturnedValue = DateTime.Parse(DateTimeLocal_lp)
                Catch ex As Exception
                    ReturnedValue = New DateTime(1900, 1, 1)
                End Try
                Return ReturnedValue
            End Get
            Set(ByVal value As DateTime)
                DateTimeLocal_lp = value.ToString("s")
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; no conversion to or from UTC happens in this class.
        ''' </summary>
        Private DateTimeUTC_lp As DateTime

        Public Property DateTimeUTC() As DateTime
            Get
                Return DateTimeUTC_lp
            End Get
            Set(ByVal value As DateTime)
                DateTimeUTC_lp = value
            End Set
        End Property

        Private JobClientInstanceNumber_lp As Integer

        ''' <summary>
        ''' free for use to number concurrent instances of JC from 0 to n. (sequence json, plmjm, etc.)
        ''' </summary>
        Public Property JobClientInstanceNumber() As Integer
            Get
                Return JobClientInstanceNumber_lp
            End Get
            Set(ByVal Value As Integer)
                JobClientInstanceNumber_lp = Value
            End Set
        End Property

        ''' <summary>
        ''' May be Nothing; ExecutingJobsCurrentN and ToString both treat Nothing like an empty
        ''' array.
        ''' </summary>
        Private ExecutingJobsCurrent_lp() As ExecutingJobInfo_cls

        Public Property ExecutingJobsCurrent() As ExecutingJobInfo_cls()
            Get
                Return ExecutingJobsCurrent_lp
            End Get
            Set(ByVal Value() As ExecutingJobInfo_cls)
                ExecutingJobsCurrent_lp = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list so callers can add without a null check, but the setter accepts
        ''' Nothing. Equals ignores this list.
        ''' </summary>
        Private _JobControlActivStatusList As New List(Of JobControlActivStatus_cls)

        Public Property JobControlActivStatusList As List(Of JobControlActivStatus_cls)
            Get
                Return _JobControlActivStatusList
            End Get
            Set(ByVal value As List(Of JobControlActivStatus_cls))
                _JobControlActivStatusList = value
            End Set
        End Property

        Public ReadOnly Property ExecutingJobsCurrentN() As Long
            Get
                ' The null-conditional gives Nothing when the array is unset, and 0L is passed as
                ' the fallback for that case; otherwise the Integer length is widened to Long.
                Return CTypeTryDefault(Of Long)(ExecutingJobsCurrent?.Length, 0L)
            End Get
        End Property

#End Region 'Properties

#Region "Properties - Hardware/System"

#Region "Cpu"

        ''' <summary>
        ''' Of the CPU figures, only CpuCoreCountAll takes part in Equals and ToString; the clock
        ''' speed and the physical counts are carried as data only.
        ''' </summary>
        Private CpuCoreCountAll_lp As Integer

        Public Property CpuCoreCountAll() As Integer
            Get
                Return CpuCoreCountAll_lp
            End Get
            Set(ByVal Value As Integer)
                CpuCoreCountAll_lp = Value
            End Set
        End Property

        ''' <summary>
        ''' Int32 and Integer are the same type, so the property and field match exactly.
        ''' </summary>
        Private CpuMaxClockSpeed_lp As Int32

        Public Property CpuMaxClockSpeed() As Integer
            Get
                Return CpuMaxClockSpeed_lp
            End Get
            Set(ByVal Value As Integer)
                CpuMaxClockSpeed_lp = Value
            End Set
        End Property

        Private CpuCoreCountPhysical_lp As Integer

        Public Property CpuCoreCountPhysical() As Integer
            Get
                Return CpuCoreCountPhysical_lp
            End Get
            Set(ByVal Value As Integer)
                CpuCoreCountPhysical_lp = Value
            End Set
        End Property

        Private PhysicalProcessorCount_lp As Integer

        ''' <summary>
        ''' CpuCores
        ''' </summary>
        Public Property PhysicalProcessorCount() As Integer
            Get
                Return PhysicalProcessorCount_lp
            End Get
            Set(ByVal Value As Integer)
                PhysicalProcessorCount_lp = Value
            End Set
        End Property

#End Region 'Cpu

#Region "Ram"

        ''' <summary>
        ''' Current free memory in MB. MemoryUsageResultGet divides it by RamSizeMB and may replace
        ''' it with the 1-minute average.
        ''' </summary>
        Private freeRamMB_lp As Single

        Public Property freeRamMB() As Single
            Get
                Return freeRamMB_lp
            End Get
            Set(ByVal Value As Single)
                freeRamMB_lp = Value
            End Set
        End Property

        ''' <summary>
        ''' Divisor of every memory percentage and upper bound for an accepted window average, so it
        ''' needs a value above zero before MemoryUsageResultGet runs.
        ''' </summary>
        Private RamSizeMB_lp As Single

        Public Property RamSizeMB() As Single
            Get
                Return RamSizeMB_lp
            End Get
            Set(ByVal Value As Single)
                RamSizeMB_lp = Value
            End Set
        End Property

#End Region 'Ram

#End Region 'Properties - Hardware/System

#Region "Properties - System Load"

        ''' <summary>
        ''' One time window of load figures: a minimum/maximum/average triple for CPU and another
        ''' for free RAM in MB.
        ''' </summary>
        <Serializable()>
        Public Class SystemLoad_cls

#Region "inner class"

            ''' <summary>
            ''' Plain triple with public fields; the parameterless constructor lets XmlSerializer
            ''' create it.
            ''' </summary>
            <Serializable()>
            Public Class MinMaxAvg_cls

                Public Sub New()
                End Sub

                Public Sub New(ByVal Minimum As Single, ByVal Maximum As Single, ByVal Average As Single)
                    Me.Minimum = Minimum
                    Me.Maximum = Maximum
                    Me.Average = Average
                End Sub

                Public Minimum As Single
                Public Maximum As Single
                Public Average As Single

#Region "Methods - Equals"

                ''' <summary>
                ''' Fails on Nothing, succeeds on the same reference, requires the exact same
                ''' runtime type (so a subclass never equals this class), then checks Minimum,
                ''' Maximum and Average in order and stops at the first mismatch.
                ''' </summary>
                Public Overrides Function Equals(ByVal obj As Object) As Boolean
                    Dim isEqual As Boolean

                    If (obj Is Nothing) Then
                        isEqual = False
                    ElseIf Object.ReferenceEquals(obj, Me) Then
                        isEqual = True
                    ElseIf Not Me.GetType() Is obj.GetType() Then
                        isEqual = False
                    Else

                        Dim Compare_obj As MinMaxAvg_cls = DirectCast(obj, MinMaxAvg_cls)
                        If Not ObjectsAreEqual(Minimum, Compare_obj.Minimum) Then
                            isEqual = False
                        ElseIf Not ObjectsAreEqual(Maximum, Compare_obj.Maximum) Then
                            isEqual = False
                        ElseIf Not ObjectsAreEqual(Average, Compare_obj.Average) Then
                            isEqual = False
                        Else
                            isEqual = True
                        End If

                    End If

                    Return isEqual
                End Function

#End Region 'Methods - Equals

            End Class

#End Region 'inner class

#Region "Properties"

            ''' <summary>
            ''' Both stay Nothing after the parameterless constructor; the result methods read .CPU
            ''' and .FreeRamMB directly on the windows they use.
            ''' </summary>
            Public CPU As MinMaxAvg_cls
            Public FreeRamMB As MinMaxAvg_cls

#End Region 'Properties

#Region "Methods - New()"

            Public Sub New()
            End Sub

            Public Sub New(ByVal CPU As MinMaxAvg_cls, ByVal FreeRamMB As MinMaxAvg_cls)
                Me.CPU = CPU
                Me.FreeRamMB = FreeRamMB
            End Sub

#End Region 'Methods - New()

#Region "Methods - Equals"

            ''' <summary>
            ''' Same pattern as the inner Equals: null check, reference check, exact type check,
            ''' then CPU before FreeRamMB.
            ''' </summary>
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim isEqual As Boolean

                If (obj Is Nothing) Then
                    isEqual = False
                ElseIf Object.ReferenceEquals(obj, Me) Then
                    isEqual = True
                ElseIf Not Me.GetType() Is obj.GetType() Then
                    isEqual = False
                Else

                    Dim Compare_obj As SystemLoad_cls = DirectCast(obj, SystemLoad_cls)
                    If Not ObjectsAreEqual(CPU, Compare_obj.CPU) Then
                        isEqual = False
                    ElseIf Not ObjectsAreEqual(FreeRamMB, Compare_obj.FreeRamMB) Then
                        isEqual = False
                    Else
                        isEqual = True
                    End If

                End If

                Return isEqual
            End Function

#End Region 'Methods - Equals

        End Class

        ''' <summary>
        ''' Only the 60-second, 5-minute and 15-minute windows feed the result methods; the
        ''' 10-second and 10-minute windows are only stored and compared in Equals.
        ''' </summary>
        Private SystemLoadTotalLast10Seconds_lp As SystemLoad_cls
        Private SystemLoadTotalLast60Seconds_lp As SystemLoad_cls
        Private SystemLoadTotalLast5Minutes_lp As SystemLoad_cls
        Private SystemLoadTotalLast10Minutes_lp As SystemLoad_cls
        Private SystemLoadTotalLast15Minutes_lp As SystemLoad_cls

        Public Property SystemLoadTotalLast10Seconds As SystemLoad_cls
            Get
                Return SystemLoadTotalLast10Seconds_lp
            End Get
            Set(value As SystemLoad_cls)
                SystemLoadTotalLast10Seconds_lp = value
            End Set
        End Property

        Public Property SystemLoadTotalLast60Seconds As SystemLoad_cls
            Get
                Return SystemLoadTotalLast60Seconds_lp
            End Get
            Set(value As SystemLoad_cls)
                SystemLoadTotalLast60Seconds_lp = value
            End Set
        End Property

        Public Property SystemLoadTotalLast5Minutes As SystemLoad_cls
            Get
                Return SystemLoadTotalLast5Minutes_lp
            End Get
            Set(value As SystemLoad_cls)
                SystemLoadTotalLast5Minutes_lp = value
            End Set
        End Property

        Public Property SystemLoadTotalLast10Minutes As SystemLoad_cls
            Get
                Return SystemLoadTotalLast10Minutes_lp
            End Get
            Set(value As SystemLoad_cls)
                SystemLoadTotalLast10Minutes_lp = value
            End Set
        End Property

        Public Property SystemLoadTotalLast15Minutes As SystemLoad_cls
            Get
                Return SystemLoadTotalLast15Minutes_lp
            End Get
            Set(value As SystemLoad_cls)
                SystemLoadTotalLast15Minutes_lp = value
            End Set
        End Property
#End Region 'Properties - System Load

#Region "Properties - Local Drives"

        ''' <summary>
        ''' Created in the constructor, so it is not Nothing unless a caller assigns Nothing later.
        ''' </summary>
        Private _LocalDrives As HostDrive.HostDrivesInfo_cls

        Public Property LocalDrives As HostDrive.HostDrivesInfo_cls
            Get
                Return _LocalDrives
            End Get
            Set(value As HostDrive.HostDrivesInfo_cls)
                _LocalDrives = value
            End Set
        End Property

#End Region 'Properties - Local Drives

#Region "Properties - Timer"

        ''' <summary>
        ''' Only LocalDrives is created here; the load windows, job array and runtime string stay
        ''' Nothing until a caller sets them.
        ''' </summary>
        Public Sub New()
            LocalDrives = New HostDrive.HostDrivesInfo_cls
        End Sub

        ''' <summary>
        ''' XmlIgnore keeps XmlSerializer away from the TimeSpan. The value travels through
        ''' JobClientRuntimeDuration_String in XmlConvert's duration format; for example, five
        ''' minutes becomes "PT5M".
        ''' </summary>
        <XmlIgnore>
        Public Property JobClientRuntimeDuration As TimeSpan
            Get
                ' XmlConvert.ToTimeSpan throws if the string is unset or not in duration format.
                ' Equals and both result methods read this property, so the string must hold a
                ' valid duration first.
                Return Xml.XmlConvert.ToTimeSpan(JobClientRuntimeDuration_String)
            End Get
            Set(ByVal Value As TimeSpan)
                JobClientRuntimeDuration_String = Xml.XmlConvert.ToString(Value)
            End Set
        End Property

        ''' <summary>
        ''' The backing string is the only stored form of the runtime; the TimeSpan property
        ''' converts on every get and set.
        ''' </summary>
        Private _JobClientRuntimeDuration_String As String

        ''' <summary>
        ''' just for purposes of deserialization.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> Public Property JobClientRuntimeDuration_String As String
            Get
                Return _JobClientRuntimeDuration_String
            End Get
            Set(ByVal value As String)
                _JobClientRuntimeDuration_String = value
            End Set
        End Property
#End Region 'Properties - Timer


#Region "Methods - Equals"

        ''' <summary>
        ''' Compares name, mode, the stored local-time string, UTC time, instance number, the job
        ''' array, all-core count, the five load windows and the runtime, in that order, and stops
        ''' at the first mismatch. The activity list, clock speed, physical counts, RAM sizes and
        ''' drives do not affect the result.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim isEqual As Boolean

            If (obj Is Nothing) Then
                isEqual = False
            ElseIf Object.ReferenceEquals(obj, Me) Then
                isEqual = True
            ElseIf Not Me.GetType() Is obj.GetType() Then
                isEqual = False
            Else

                Dim Compare_obj As HostInfo_cls = DirectCast(obj, HostInfo_cls)
                If Not ObjectsAreEqual(HostName_lp, Compare_obj.HostName_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(JobClientMode_lp, Compare_obj.JobClientMode_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(DateTimeLocal_lp, Compare_obj.DateTimeLocal_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(DateTimeUTC_lp, Compare_obj.DateTimeUTC_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(JobClientInstanceNumber_lp, Compare_obj.JobClientInstanceNumber_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(ExecutingJobsCurrent_lp, Compare_obj.ExecutingJobsCurrent_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(CpuCoreCountAll, Compare_obj.CpuCoreCountAll_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(SystemLoadTotalLast10Seconds_lp, Compare_obj.SystemLoadTotalLast10Seconds_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(SystemLoadTotalLast60Seconds_lp, Compare_obj.SystemLoadTotalLast60Seconds_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(SystemLoadTotalLast5Minutes_lp, Compare_obj.SystemLoadTotalLast5Minutes_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(SystemLoadTotalLast10Minutes_lp, Compare_obj.SystemLoadTotalLast10Minutes_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(SystemLoadTotalLast15Minutes_lp, Compare_obj.SystemLoadTotalLast15Minutes_lp) Then
                    isEqual = False
                ElseIf Not ObjectsAreEqual(JobClientRuntimeDuration, Compare_obj.JobClientRuntimeDuration) Then
                    isEqual = False
                Else
                    isEqual = True
                End If

            End If

            Return isEqual
        End Function

#End Region 'Methods - Equals

#Region "Methods - ToString()"

        ''' <summary>
        ''' One line of "Key=value;" pairs for logs. An unset or empty ExecutingJobsCurrent gives
        ''' "CurrentExecutingJobs=0;".
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim OutputString As New Text.StringBuilder
            Dim CurrentExecutingJobsString As New Text.StringBuilder

            ' The segment starts with the job count, and each job name follows after a slash; for
            ' example, jobs A and B give "2/A/B".
            CurrentExecutingJobsString.Append(ExecutingJobsCurrentN)

            For Each CurrEJob In If(ExecutingJobsCurrent, {})
                CurrentExecutingJobsString.Append("/").Append(CurrEJob.Name)
            Next

            With OutputString
                .Append("HostName=").Append(HostName).Append(";"c)
                .Append("ClientMode=").Append(JobClientMode.ToString).Append(";"c)
                ' Formatted with the current culture; when the stored string cannot be parsed, the
                ' fallback from the getter is printed.
                .Append("DateTimeLocal=").Append(DateTimeLocal.ToString).Append(";"c)
                .Append("DateTimeUTC=").Append(DateTimeUTC.ToString).Append(";"c)
                .Append("CurrentExecutingJobs=").Append(CurrentExecutingJobsString.ToString).Append(";"c)
                ' Anyone parsing these logs must match the exact key literals, including
                ' "CpuCureCount".
                .Append("CpuCureCount=").Append(CpuCoreCountAll.ToString).Append(";"c)
                .Append("RamSizeMB=").Append(RamSizeMB.ToString).Append(";"c)
            End With

            Return OutputString.ToString
        End Function

#End Region 'Methods - ToString()

#Region "Methods - CPUUtilizationResult"

        ''' <summary>
        ''' Rounds the three window CPU averages and classifies only the 1-minute value against the
        ''' two thresholds. The 5- and 15-minute values appear only in the usage message.
        ''' </summary>
        Public Function CPUUtilizationResultGet(ByVal HostCPUUtilizationSettings_Obj_p As HostSystemUsage.HostCPUUtilizationSettings_cls) As HostSystemUsage.HostCPUUtilizationResult_cls
            Try


                Dim HostCPUUtilizationResult As New HostSystemUsage.HostCPUUtilizationResult_cls
                With HostCPUUtilizationResult
                    ' Math.Round on the widened Single uses round-half-to-even, so 42.5 becomes 42
                    ' and 43.5 becomes 44.
                    .CPUUtilizationAverage_Last1Min = Math.Round(SystemLoadTotalLast60Seconds.CPU.Average)
                    .CPUUtilizationAverage_Last5Min = Math.Round(SystemLoadTotalLast5Minutes.CPU.Average)
                    .CPUUtilizationAverage_Last15Min = Math.Round(SystemLoadTotalLast15Minutes.CPU.Average)


                    ' The first matching case wins. With OK=70 and ERR=90: 65 gives OK, 70 and 90
                    ' both give WARNING because the range is inclusive, and 91 gives Danger.
                    Select Case .CPUUtilizationAverage_Last1Min
                        Case Is < HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckOK
                            .Status = HostSystemUsage.HostCPUUtilizationResultEnum.OK
                            ' {0,2} right-aligns the number in two characters, so 5 prints as "
                            ' 5".
                            .Message_Result = String.Format("{0,2}% Utilization, Result:{1}:<{2,2}%",
                                                            .CPUUtilizationAverage_Last1Min,
                                                            .Status,
                                                            HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckOK)
                        Case HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckOK _
                             To HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckERR
                            .Status = HostSystemUsage.HostCPUUtilizationResultEnum.WARNING
                            .Message_Result = String.Format("{0,2}% Utilization, Result:{1}:betw {2,2}%-{3,2}%",
                                                            .CPUUtilizationAverage_Last1Min,
                                                            .Status,
                                                            HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckOK,
                                                            HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckERR)
                        Case Is > HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckERR
                            .Status = HostSystemUsage.HostCPUUtilizationResultEnum.Danger
                            .Message_Result = String.Format("{0,2}% Utilization, Result:{1}:>{2,2}%",
                                                            .CPUUtilizationAverage_Last1Min,
                                                            .Status,
                                                            HostCPUUtilizationSettings_Obj_p.CpuUtilizationCheckERR)
                    End Select

                    ' A window longer than the runtime so far is not yet full, so its value is
                    ' replaced by "~". With three minutes of runtime, both the 5m and 15m slots
                    ' show "~".
                    Dim Last5MinString As String = .CPUUtilizationAverage_Last5Min.ToString
                    If JobClientRuntimeDuration < New TimeSpan(0, 5, 0) Then Last5MinString = "~"
                    Dim Last15MinString As String = .CPUUtilizationAverage_Last15Min.ToString
                    If JobClientRuntimeDuration < New TimeSpan(0, 15, 0) Then Last15MinString = "~"

                    .Message_Usage = String.Format("{0,2}%(1m) {1,2}%(5m) {2,2}%(15m)",
                                                   .CPUUtilizationAverage_Last1Min,
                                                   Last5MinString,
                                                   Last15MinString)

                End With

                Return HostCPUUtilizationResult

            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region 'Methods - CPUUtilizationResult

#Region "Methods - MemoryUsageResult"

        ''' <summary>
        ''' Current usage is 100 minus the rounded free-RAM percentage; for example, 4000 free of
        ''' 16000 gives 100 - 25 = 75. Each window average counts only if it is above 0 and no more
        ''' than RamSizeMB; otherwise its usage becomes -1.
        ''' </summary>
        Public Function MemoryUsageResultGet(ByVal HostMemoryUsageSettings_Obj_p As HostSystemUsage.HostMemoryUsageSettings_cls) As HostSystemUsage.HostMemoryUsageResult_cls
            Try


                Dim HostMemoryUsageResult As New HostSystemUsage.HostMemoryUsageResult_cls
                With HostMemoryUsageResult
                    .MemoryUsageAverage_Current = 100 - Math.Round(freeRamMB * 100 / RamSizeMB)
                    ' And evaluates both comparisons; neither has side effects, so the result
                    ' equals AndAlso here. An unfilled window with an average of 0 fails the first
                    ' test.
                    If SystemLoadTotalLast60Seconds.FreeRamMB.Average > 0 And SystemLoadTotalLast60Seconds.FreeRamMB.Average <= RamSizeMB Then
                        .MemoryUsageAverage_Last1Min = 100 - Math.Round(SystemLoadTotalLast60Seconds.FreeRamMB.Average * 100 / RamSizeMB)
                    Else
                        .MemoryUsageAverage_Last1Min = -1
                    End If
                    If SystemLoadTotalLast5Minutes.FreeRamMB.Average > 0 And SystemLoadTotalLast5Minutes.FreeRamMB.Average <= RamSizeMB Then
                        .MemoryUsageAverage_Last5Min = 100 - Math.Round(SystemLoadTotalLast5Minutes.FreeRamMB.Average * 100 / RamSizeMB)
                    Else
                        .MemoryUsageAverage_Last5Min = -1
                    End If
                    If SystemLoadTotalLast15Minutes.FreeRamMB.Average > 0 And SystemLoadTotalLast15Minutes.FreeRamMB.Average <= RamSizeMB Then
                        .MemoryUsageAverage_Last15Min = 100 - Math.Round(SystemLoadTotalLast15Minutes.FreeRamMB.Average * 100 / RamSizeMB)
                    Else
                        .MemoryUsageAverage_Last15Min = -1
                    End If

                    ' change freeRamMB to avg mb for future process depiction
                    If .MemoryUsageAverage_Last1Min >= 0 AndAlso .MemoryUsageAverage_Last1Min <= 100 Then freeRamMB = SystemLoadTotalLast60Seconds.FreeRamMB.Average

                    ' By this point freeRamMB may already hold the 1-minute average, which stays
                    ' on the instance after the call. Here higher is better: with OK=2000 and
                    ' ERR=1000, 2500 gives OK, 2000 and 1000 give WARNING (inclusive range), and
                    ' 999.5 gives Danger.
                    Select Case freeRamMB
                        Case Is > HostMemoryUsageSettings_Obj_p.MemoryUsageCheckOK
                            .Status = HostSystemUsage.HostMemoryUsageResultEnum.OK
                            .Message_Result = String.Format("{0}mb free memory, Result:{1}:>{2}mb",
                                                            Math.Round(freeRamMB),
                                                            .Status,
                                                            HostMemoryUsageSettings_Obj_p.MemoryUsageCheckOK)
                        Case HostMemoryUsageSettings_Obj_p.MemoryUsageCheckERR _
                             To HostMemoryUsageSettings_Obj_p.MemoryUsageCheckOK
                            .Status = HostSystemUsage.HostMemoryUsageResultEnum.WARNING
                            ' The warning text lists the OK threshold first and the ERR threshold
                            ' second, so the upper bound comes before the lower one.
                            .Message_Result = String.Format("{0}mb free memory, Result:{1}:betw {2}mb-{3}mb",
                                                            Math.Round(freeRamMB),
                                                            .Status,
                                                            HostMemoryUsageSettings_Obj_p.MemoryUsageCheckOK,
                                                            HostMemoryUsageSettings_Obj_p.MemoryUsageCheckERR)
                        Case Is < HostMemoryUsageSettings_Obj_p.MemoryUsageCheckERR
                            .Status = HostSystemUsage.HostMemoryUsageResultEnum.Danger
                            .Message_Result = String.Format("{0}mb free memory, Result:{1}:<{2}mb",
                                                            Math.Round(freeRamMB),
                                                            .Status,
                                                            HostMemoryUsageSettings_Obj_p.MemoryUsageCheckERR)
                    End Select


                    ' The same runtime rule as the CPU message applies. A slot can still show -1
                    ' when the runtime is long enough but the window average was rejected.
                    Dim Last5MinString As String = .MemoryUsageAverage_Last5Min.ToString
                    If JobClientRuntimeDuration < New TimeSpan(0, 5, 0) Then Last5MinString = "~"
                    Dim Last15MinString As String = .MemoryUsageAverage_Last15Min.ToString
                    If JobClientRuntimeDuration < New TimeSpan(0, 15, 0) Then Last15MinString = "~"

                    ' The current and 1-minute values are never replaced by "~"; a rejected
                    ' 1-minute average prints as -1.
                    .Message_Usage = String.Format("{0,2}%(curr) {1,2}%(1m) {2,2}%(5m) {3,2}%(15m)",
                                                   .MemoryUsageAverage_Current,
                                                   .MemoryUsageAverage_Last1Min,
                                                   Last5MinString,
                                                   Last15MinString)
                End With

                Return HostMemoryUsageResult
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region 'Methods - MemoryUsageResult

    End Class

End Namespace
