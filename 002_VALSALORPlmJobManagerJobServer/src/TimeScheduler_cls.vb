Option Compare Text

Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Tests a point in time against schedule text. The text holds rules in square brackets, usually
''' one a line; text outside the brackets is ignored. A rule holds blank-separated KEY=VALUE
''' tokens, and it matches when all its time tokens match:
''' <list type="bullet">
''' <item>WD=1-5: weekdays, 1=Monday .. 7=Sunday; a range, a single day or a comma list
''' (WD=1,3,5). A range may wrap the week end: WD=6-1 is Saturday, Sunday and Monday.</item>
''' <item>TS=18:00-19:30: a daily time window, start included and end excluded. An end before the
''' start runs over midnight into the next day: [WD=6-7 TS=20:00-02:00] holds from Saturday 20:00
''' to Monday 02:00. Without WD it holds every day.</item>
''' <item>TS=dd.MM.yyyy_HH:mm-dd.MM.yyyy_HH:mm: one time span, start included and end excluded.</item>
''' <item>DA=dd.MM.yyyy-dd.MM.yyyy: whole days, both included.</item>
''' <item>RB=YES: a reboot is asked for while the rule matches (RB=NO or no RB token: none).</item>
''' </list>
''' A rule with an unknown token, a value that does not parse or no time token matches never.
''' The results of an evaluation are read from this object right after it.
''' </summary>
Public Class TimeScheduler_cls

    ''' <summary>
    ''' What a schedule asks of the job client while one of its rules matches.
    ''' </summary>
    Public Class JobClientControl_cls
        ''' <summary>
        ''' True when the matching rule holds RB=YES.
        ''' </summary>
        Public Property RebootDo As Boolean
    End Class

    Private ReadOnly SchedulerName_lp As String

    ''' <summary>
    ''' SchedulerName_p names the scheduler, e.g. "TS:03 JS.Active Control".
    ''' </summary>
    Public Sub New(SchedulerName_p As String)
        SchedulerName_lp = SchedulerName_p
        JobClientControl_Obj = New JobClientControl_cls
        ScheduleSegmentLastAnalysed = ""
    End Sub

    ''' <summary>
    ''' True when the last evaluated time matched a rule.
    ''' </summary>
    Public Property ResultScheduldeDateTimeIsValid As Boolean

    ''' <summary>
    ''' The rule, with its brackets, that the last evaluation analysed last: the matching rule, or
    ''' the last rule of the text when none matched ("" for a text without rules).
    ''' </summary>
    Public Property ScheduleSegmentLastAnalysed As String

    ''' <summary>
    ''' Reboot request of the matching rule of the last evaluation.
    ''' </summary>
    Public Property JobClientControl_Obj As JobClientControl_cls

    Private Shared ReadOnly RuleRegex As New Regex("\[(?<rule>[^\[\]]*)\]")

    ''' <summary>
    ''' Evaluates the schedule text at DateTime_p and stores the results in this object. The rules
    ''' are tested in order, and the first match ends the evaluation.
    ''' </summary>
    Public Function ScheduleString_Valid_by_Time(DateTime_p As Date, ScheduleString_p As String) As Boolean
        ResultScheduldeDateTimeIsValid = False
        ScheduleSegmentLastAnalysed = ""
        JobClientControl_Obj = New JobClientControl_cls

        If String.IsNullOrEmpty(ScheduleString_p) Then Return False

        For Each Rule_m As Match In RuleRegex.Matches(ScheduleString_p)
            ScheduleSegmentLastAnalysed = Rule_m.Value
            Dim RebootDo_l As Boolean = False
            If RuleMatches(Rule_m.Groups("rule").Value, DateTime_p, RebootDo_l) Then
                ResultScheduldeDateTimeIsValid = True
                JobClientControl_Obj.RebootDo = RebootDo_l
                Exit For
            End If
        Next

        Return ResultScheduldeDateTimeIsValid
    End Function

    ''' <summary>
    ''' Tests one rule (the text between the brackets) at DateTime_p. RebootDo_pr receives the RB
    ''' token of the rule.
    ''' </summary>
    Private Shared Function RuleMatches(Rule_p As String, DateTime_p As Date, ByRef RebootDo_pr As Boolean) As Boolean
        Dim WeekDays_l As List(Of Integer) = Nothing
        Dim DayTimeFrom_l As TimeSpan? = Nothing
        Dim DayTimeTo_l As TimeSpan? = Nothing
        Dim SpanFrom_l As Date? = Nothing
        Dim SpanTo_l As Date? = Nothing
        Dim DateFrom_l As Date? = Nothing
        Dim DateTo_l As Date? = Nothing
        RebootDo_pr = False

        For Each Token_l As String In Rule_p.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim Pos_l As Integer = Token_l.IndexOf("="c)
            If Pos_l < 1 Then Return False
            Dim Key_l As String = Token_l.Substring(0, Pos_l).Trim
            Dim Value_l As String = Token_l.Substring(Pos_l + 1).Trim

            Select Case Key_l
                Case "WD"
                    WeekDays_l = WeekDaysParse(Value_l)
                    If WeekDays_l Is Nothing Then Return False
                Case "TS"
                    Dim Parts_l As String() = Value_l.Split("-"c)
                    If Parts_l.Length <> 2 Then Return False
                    If Value_l.Contains("_") Then
                        SpanFrom_l = DateTimeParse(Parts_l(0), "dd.MM.yyyy_HH:mm")
                        SpanTo_l = DateTimeParse(Parts_l(1), "dd.MM.yyyy_HH:mm")
                        If Not SpanFrom_l.HasValue OrElse Not SpanTo_l.HasValue Then Return False
                    Else
                        Dim From_l As Date? = DateTimeParse(Parts_l(0), "HH:mm")
                        Dim To_l As Date? = DateTimeParse(Parts_l(1), "HH:mm")
                        If Not From_l.HasValue OrElse Not To_l.HasValue Then Return False
                        DayTimeFrom_l = From_l.Value.TimeOfDay
                        DayTimeTo_l = To_l.Value.TimeOfDay
                    End If
                Case "DA"
                    Dim Parts_l As String() = Value_l.Split("-"c)
                    If Parts_l.Length <> 2 Then Return False
                    DateFrom_l = DateTimeParse(Parts_l(0), "dd.MM.yyyy")
                    DateTo_l = DateTimeParse(Parts_l(1), "dd.MM.yyyy")
                    If Not DateFrom_l.HasValue OrElse Not DateTo_l.HasValue Then Return False
                Case "RB"
                    Select Case Value_l
                        Case "YES"
                            RebootDo_pr = True
                        Case "NO"
                            RebootDo_pr = False
                        Case Else
                            Return False
                    End Select
                Case Else
                    Return False
            End Select
        Next

        ' A rule needs at least one time token.
        If WeekDays_l Is Nothing AndAlso Not DayTimeFrom_l.HasValue AndAlso Not SpanFrom_l.HasValue AndAlso Not DateFrom_l.HasValue Then Return False

        If SpanFrom_l.HasValue AndAlso Not (DateTime_p >= SpanFrom_l.Value AndAlso DateTime_p < SpanTo_l.Value) Then Return False
        If DateFrom_l.HasValue AndAlso Not (DateTime_p.Date >= DateFrom_l.Value AndAlso DateTime_p.Date <= DateTo_l.Value) Then Return False

        If DayTimeFrom_l.HasValue Then
            Dim TimeOfDay_l As TimeSpan = DateTime_p.TimeOfDay
            If DayTimeFrom_l.Value <= DayTimeTo_l.Value Then
                ' Same-day window on a listed day.
                If Not (TimeOfDay_l >= DayTimeFrom_l.Value AndAlso TimeOfDay_l < DayTimeTo_l.Value) Then Return False
                If WeekDays_l IsNot Nothing AndAlso Not WeekDays_l.Contains(WeekDayNumber(DateTime_p)) Then Return False
            Else
                ' Over midnight: the evening part belongs to a listed day, the morning part to the
                ' day after one.
                Dim InEvening_l As Boolean = TimeOfDay_l >= DayTimeFrom_l.Value AndAlso
                    (WeekDays_l Is Nothing OrElse WeekDays_l.Contains(WeekDayNumber(DateTime_p)))
                Dim InMorning_l As Boolean = TimeOfDay_l < DayTimeTo_l.Value AndAlso
                    (WeekDays_l Is Nothing OrElse WeekDays_l.Contains(WeekDayNumber(DateTime_p.AddDays(-1))))
                If Not (InEvening_l OrElse InMorning_l) Then Return False
            End If
        ElseIf WeekDays_l IsNot Nothing Then
            ' Weekdays without a time window: the whole day.
            If Not WeekDays_l.Contains(WeekDayNumber(DateTime_p)) Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 1=Monday .. 7=Sunday.
    ''' </summary>
    Private Shared Function WeekDayNumber(DateTime_p As Date) As Integer
        If DateTime_p.DayOfWeek = DayOfWeek.Sunday Then Return 7
        Return CInt(DateTime_p.DayOfWeek)
    End Function

    ''' <summary>
    ''' "1-5", "6-1", "3" or "1,3,5" to the day numbers; Nothing when a part is not a day 1 to 7.
    ''' </summary>
    Private Shared Function WeekDaysParse(Value_p As String) As List(Of Integer)
        Dim Days_l As New List(Of Integer)
        For Each Part_l As String In Value_p.Split(","c)
            Dim Bounds_l As String() = Part_l.Split("-"c)
            Dim From_l, To_l As Integer
            If Bounds_l.Length > 2 Then Return Nothing
            If Not Integer.TryParse(Bounds_l(0), From_l) Then Return Nothing
            If Bounds_l.Length = 2 Then
                If Not Integer.TryParse(Bounds_l(1), To_l) Then Return Nothing
            Else
                To_l = From_l
            End If
            If From_l < 1 OrElse From_l > 7 OrElse To_l < 1 OrElse To_l > 7 Then Return Nothing
            Dim Day_l As Integer = From_l
            Do
                If Not Days_l.Contains(Day_l) Then Days_l.Add(Day_l)
                If Day_l = To_l Then Exit Do
                Day_l = If(Day_l = 7, 1, Day_l + 1)
            Loop
        Next
        Return Days_l
    End Function

    Private Shared Function DateTimeParse(Value_p As String, Format_p As String) As Date?
        Dim Result_l As Date
        If Date.TryParseExact(Value_p.Trim, Format_p, CultureInfo.InvariantCulture, DateTimeStyles.None, Result_l) Then
            Return Result_l
        End If
        Return Nothing
    End Function

    Public Overrides Function ToString() As String
        Return $"{SchedulerName_lp}: {ScheduleSegmentLastAnalysed}"
    End Function

End Class
