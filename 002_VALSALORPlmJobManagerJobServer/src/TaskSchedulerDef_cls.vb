' Holds one task-scheduler entry and moves its data to and from a DataRow. Assigning a row to the
' transfer property stores the row and copies every column into the properties. The write-back
' method copies only the state and progress fields to a row. The constructor resets all fields,
' with 1/1/1900 serving as the "no date" value. Process-type strings read from the row are mapped
' to the enum, with TaskJob as the fallback.
Option Compare Text

Imports Jf.FuncCollection
Imports VALSALOR.Tools
Imports System.Xml

Public Class TaskSchedulerDef_cls

    ''' <summary>
    ''' Defaults are set on construction so that string properties start as "" rather than Nothing,
    ''' which lets NameDescription trim them safely.
    ''' </summary>
    Public Sub New()
        ResetDataToDefault_Values()
    End Sub

    Public ReadOnly Property NameDescriptionForPrint() As String
        Get
            ' Name and Description are padded to fixed widths of 15 and 25 so that entries print
            ' as aligned columns.
            Return "[" & JF_ToolsString.StringPadRight(Name, 15, " ", "", "~"c) & JF_ToolsString.StringPadRight(Description.Trim, 25, " ", "]", "~"c)
        End Get
    End Property

    Public ReadOnly Property NameDescription() As String
        Get
            ' Example: Name "Job1" and Description " Nightly " produce "[Job1:'Nightly']".
            Return "[" & Name.Trim & ":'" & Description.Trim & "']"
        End Get
    End Property
    Property Active As Boolean
    Property ReDo As Boolean
    Property Name As String
    Property Order As String ' Example: 012 012.1    - warum? Supply Scheduler will nach Namen sortiuert haben und wenn Namen neu angelegt werden nten in order eingereiht werden können
    ' order bedeutet die plaungss-folgereihenfolge, neu muss ein abarbeitungsfeld sein

    Property Description As String
    Property TimeSchedule As String
    Property Id As Guid
    Property cmd As String
    Property cmdPara As String
    Property ProcessState As String

    ''' <summary>
    ''' TaskExcuteOnComputers: At which Computer Name should the Job be excuted
    ''' </summary>
    ''' <remarks>
    ''' Default value:
    '''     no value (string empty = "") -> execute only one job for all executers
    ''' Other values:
    '''     computer name -> execute only on that computer / in one job for all executers with  that computer name
    '''     @@Executer -> execute for every executer one job / 
    '''                   to devide the processing of the object between the executer
    ''' </remarks>
    Property TaskExcuteOnComputers As String
    Property ProcessStepControl As String
    Property ProcessLastMsg As String
    Property Note As String

    Property ProcessLastRunStart As Date
    Property ProcessLastRunEnd As Date

    ''' <summary>
    ''' Stored as SByte, so JPJob is 0 and TaskJob is 1.
    ''' </summary>
    Enum TaskShedulerProcessType_Enum As SByte
        JPJob
        TaskJob
    End Enum

    Public Property ProcessType As TaskShedulerProcessType_Enum
        Get
            Return mProcessType
        End Get

        Set(ByVal Value As TaskShedulerProcessType_Enum)
            mProcessType = Value
        End Set
    End Property

    Public Property ProcessTaskParameterPacket As TaskParameterPacket
        Get
            Return mProcessTaskParameterPacket
        End Get

        Set(ByVal Value As TaskParameterPacket)
            mProcessTaskParameterPacket = Value
        End Set
    End Property

    Public Property ProcessOwner As String
        Get
            Return mProcessOwner
        End Get

        Set(ByVal Value As String)
            mProcessOwner = Value
        End Set
    End Property

    Public Property ProcessObjectsProcStateCol As String
        Get
            Return mProcessObjectsProcStateCol
        End Get

        Set(ByVal Value As String)
            mProcessObjectsProcStateCol = Value
        End Set
    End Property


    ''' <summary>
    ''' These names must match the columns of the scheduler table. Indexing a DataRow with a column
    ''' name that does not exist throws.
    ''' </summary>
    Const cColNameID = "ID"
    Const cColNameActive = "Active"
    Const cColNameName = "Name"
    Const cColNameOrder = "Order"
    Const cColNameReDo = "ReDo"
    Const cColNameDescription = "Description"
    Const cColNameNote = "Note"
    Const cColNameTimeSchedule = "TimeSchedule"
    Const cColNameTaskExcuteOnComputers = "TaskExcuteOnComputers"
    Const cColNameProcessType = "ProcessType"
    Const cColNameProcessTaskParameterPacket = "ProcessTaskParameterPacket"
    Const cColNameProcessOwner = "ProcessOwner"
    Const cColNameProcessLastRunStart = "ProcessLastRunStart"
    Const cColNameProcessLastRunEnd = "ProcessLastRunEnd"
    Const cColNameProcessState = "ProcessState"
    Const cColNameProcessStepControl = "ProcessStepControl"
    Const cColNameProcessLastMsg = "ProcessLastMsg"
    Const cColNameProcessObjectsProcStateCol = "ProcessObjectsProcStateCol"
    Const cColNameCmd = "cmd"
    Const cColNameCmdPara = "cmdPara"


    Public Overrides Function ToString() As String
        Return NameDescription
    End Function

    Private mProcessOwner As String
    Private mProcessTaskParameterPacket As TaskParameterPacket
    Private mProcessType As TaskShedulerProcessType_Enum
    Private mProcessObjectsProcStateCol As String

    ''' <summary>
    ''' "" and "Task.Job" map to TaskJob, and "JobPlaner.Job" maps to JPJob; under Option Compare
    ''' Text these string comparisons ignore case. Any other string goes to Enum.Parse, so "JPJob"
    ''' or "0" also works. Any string that cannot be parsed falls back to TaskJob.
    ''' </summary>
    Public Function TaskShedulerProcessTypeStringToEnum(TaskShedulerProcessTypeString_p As String) As TaskShedulerProcessType_Enum
        Try
            If TaskShedulerProcessTypeString_p = "" Then
                Return TaskShedulerProcessType_Enum.TaskJob
            End If
            If TaskShedulerProcessTypeString_p = "Task.Job" Then
                Return TaskShedulerProcessType_Enum.TaskJob
            End If
            If TaskShedulerProcessTypeString_p = "JobPlaner.Job" Then
                Return TaskShedulerProcessType_Enum.JPJob
            End If
            Return CSByte([Enum].Parse(GetType(TaskShedulerProcessType_Enum), TaskShedulerProcessTypeString_p))

        Catch ex As Exception
            Return TaskShedulerProcessType_Enum.TaskJob
        End Try
    End Function

    ''' <summary>
    ''' XmlIgnore keeps the DataRow out of XML serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property TaskScheduler_Prop_TransferData_from_DataRow_AndSetDataRow As DataRow
        Get
            Return TaskScheduler_DataRow_lp
        End Get

        Set(value As DataRow)
            ' The row is stored before it is read, so the getter returns it later. Assigning
            ' Nothing only clears the stored row and leaves the other properties unchanged.
            TaskScheduler_DataRow_lp = value          ' read current TaskScheduler_DataRow from TaskScheduler_DataRow_lp (to show the 'DataRow Struct Element Collumn')
            If TaskScheduler_DataRow_lp IsNot Nothing Then
                ' The ID column must hold a Guid. DirectCast of DBNull or any other type throws.
                Id = DirectCast(TaskScheduler_DataRow_lp(cColNameID), Guid)

                Order = TaskScheduler_DataRow_lp(cColNameOrder).ToString.Trim
                ' Active and ReDo become False when the column value cannot be converted to
                ' Boolean.
                Active = JF_Tools.CTypeTryDefault(Of Boolean)(TaskScheduler_DataRow_lp(cColNameActive), False)
                ReDo = JF_Tools.CTypeTryDefault(Of Boolean)(TaskScheduler_DataRow_lp(cColNameReDo), False)
                Name = TaskScheduler_DataRow_lp(cColNameName).ToString.Trim
                Description = TaskScheduler_DataRow_lp(cColNameDescription).ToString.Trim
                Note = TaskScheduler_DataRow_lp(cColNameNote).ToString.Trim
                TaskExcuteOnComputers = TaskScheduler_DataRow_lp(cColNameTaskExcuteOnComputers).ToString.Trim
                ' TimeSchedule, ProcessState and ProcessStepControl keep their whitespace; the
                ' other text columns are trimmed.
                TimeSchedule = TaskScheduler_DataRow_lp(cColNameTimeSchedule).ToString
                cmd = TaskScheduler_DataRow_lp(cColNameCmd).ToString.Trim
                cmdPara = TaskScheduler_DataRow_lp(cColNameCmdPara).ToString.Trim

                ProcessState = TaskScheduler_DataRow_lp(cColNameProcessState).ToString
                ProcessStepControl = TaskScheduler_DataRow_lp(cColNameProcessStepControl).ToString
                ProcessLastMsg = TaskScheduler_DataRow_lp(cColNameProcessLastMsg).ToString.Trim
                ' Run times that cannot be converted become 1/1/1900, the same "no date" value
                ' used by the reset and the write-back.
                ProcessLastRunEnd = JF_Tools.CTypeTryDefault(Of Date)(TaskScheduler_DataRow_lp(cColNameProcessLastRunEnd), #1/1/1900#)
                ProcessLastRunStart = JF_Tools.CTypeTryDefault(Of Date)(TaskScheduler_DataRow_lp(cColNameProcessLastRunStart), #1/1/1900#)
                ProcessType = TaskShedulerProcessTypeStringToEnum(TaskScheduler_DataRow_lp(cColNameProcessType).ToString)
                ProcessOwner = TaskScheduler_DataRow_lp(cColNameProcessOwner).ToString.Trim

                ProcessTaskParameterPacket = TaskParameterPacket.DeSerialize(TaskScheduler_DataRow_lp(cColNameProcessTaskParameterPacket).ToString)

                ProcessObjectsProcStateCol = TaskScheduler_DataRow_lp(cColNameProcessObjectsProcStateCol).ToString.Trim

            End If
        End Set
    End Property


    Private TaskScheduler_DataRow_lp As DataRow
    ''' <summary>
    ''' Active, ProcessState, ReDo and ProcessStepControl are always written. When
    ''' SetOnlyActiveAndProcessState_p is False, the last message and run times are written too. No
    ''' other property is written back to the row by this method.
    ''' </summary>
    Sub TaskScheduler_Prop_TransferData_from_Prop_to_DataRow(ByRef TaskScheduler_DataRow_p As DataRow, SetOnlyActiveAndProcessState_p As Boolean)
        ' do NOT WRITE/change these Values because job progress bar works with it (TaskSchedulerSupplyJobWorker)

        TaskScheduler_DataRow_p(cColNameActive) = Active
        TaskScheduler_DataRow_p(cColNameProcessState) = ProcessState
        TaskScheduler_DataRow_p(cColNameReDo) = ReDo

        TaskScheduler_DataRow_p(cColNameProcessStepControl) = ProcessStepControl

        If SetOnlyActiveAndProcessState_p = False Then
            TaskScheduler_DataRow_p(cColNameProcessLastMsg) = ProcessLastMsg
            ' The end time is skipped while it still holds 1/1/1900, so an existing end time in
            ' the row is not overwritten. The start time is written unconditionally.
            If ProcessLastRunEnd <> #1/1/1900# Then TaskScheduler_DataRow_p(cColNameProcessLastRunEnd) = ProcessLastRunEnd
            TaskScheduler_DataRow_p(cColNameProcessLastRunStart) = ProcessLastRunStart
        End If

    End Sub

    Sub ResetDataToDefault_Values()
        ' Clears the stored DataRow; assigning Nothing to the property does not copy any values.
        TaskScheduler_Prop_TransferData_from_DataRow_AndSetDataRow = Nothing
        ' Nothing for a Guid gives Guid.Empty.
        Id = Nothing
        Order = ""
        Active = False
        ReDo = False
        Name = ""
        Description = ""

        Note = ""
        TaskExcuteOnComputers = ""
        TimeSchedule = ""
        cmd = ""
        cmdPara = ""
        ProcessState = ""
        ProcessStepControl = ""
        ProcessLastMsg = ""
        ProcessLastRunStart = #1/1/1900#
        ProcessLastRunEnd = #1/1/1900#

        ' TaskJob matches the fallback used by TaskShedulerProcessTypeStringToEnum.
        ProcessType = TaskShedulerProcessType_Enum.TaskJob

        ProcessObjectsProcStateCol = ""
    End Sub

End Class
