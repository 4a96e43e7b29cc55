Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

Public Class TaskSchedulerTests

    ''' <summary>
    ''' Builds an in-memory table with the columns the transfer reads: Guid, Boolean and Date
    ''' columns typed as the asserts need, all others text.
    ''' </summary>
    Private Shared Function SchedulerTable() As DataTable
        Dim table As New DataTable("TaskScheduler")
        table.Columns.Add("ID", GetType(Guid))
        table.Columns.Add("Active", GetType(Boolean))
        table.Columns.Add("ReDo", GetType(Boolean))
        table.Columns.Add("ProcessLastRunStart", GetType(Date))
        table.Columns.Add("ProcessLastRunEnd", GetType(Date))
        For Each name In {"Name", "Order", "Description", "Note", "TimeSchedule", "TaskExcuteOnComputers", "ProcessType",
                          "ProcessTaskParameterPacket", "ProcessOwner", "ProcessState", "ProcessStepControl", "ProcessLastMsg",
                          "ProcessObjectsProcStateCol", "cmd", "cmdPara"}
            table.Columns.Add(name, GetType(String))
        Next
        Return table
    End Function

    ''' <summary>
    ''' Job 5: a scheduler row is read into a task, printed, and its run state written back.
    ''' </summary>
    <Fact>
    Public Sub TaskRow_IsReadIntoTask_AndRunStateWrittenBack()
        Dim table = SchedulerTable()
        Dim row = table.NewRow()
        Dim id = Guid.NewGuid(), lastEnd = Now.AddHours(-20)
        ' DBNull for ReDo is read as False.
        row("ID") = id : row("Active") = True : row("ReDo") = DBNull.Value
        ' The padding spaces check trimming. Order, Name, Description and cmd come back trimmed,
        ' while TimeSchedule keeps its trailing space.
        row("Name") = " NightlyImport " : row("Order") = "012.1 " : row("Description") = " import of all sites "
        row("TimeSchedule") = "0 2 * * * " : row("ProcessType") = "JobPlaner.Job"
        ' The packet is stored serialized. Reading it back gives the parameter string, and the
        ' variable set as "jm_mode" is found under "JM_MODE".
        row("ProcessTaskParameterPacket") = New TaskParameterPacket("-site tc10", New Hashtable From {{"jm_mode", "full"}}).Serialize()
        ' A DBNull start is read as #1/1/1900#.
        row("ProcessLastRunStart") = DBNull.Value : row("ProcessLastRunEnd") = lastEnd
        row("ProcessState") = "idle" : row("cmd") = " import.cmd " : row("ProcessOwner") = "jm"
        table.Rows.Add(row)

        Dim task As New TaskSchedulerDef_cls With {.TaskScheduler_Prop_TransferData_from_DataRow_AndSetDataRow = row}
        Assert.Equal(id, task.Id)
        Assert.True(task.Active)
        Assert.False(task.ReDo)
        Assert.Equal("012.1", task.Order)
        Assert.Equal("0 2 * * * ", task.TimeSchedule)
        Assert.Equal("import.cmd", task.cmd)
        ' cmdPara was never set, so its DBNull comes back as "".
        Assert.Equal("", task.cmdPara)
        ' The table text "JobPlaner.Job" maps to JPJob.
        Assert.Equal(TaskSchedulerDef_cls.TaskShedulerProcessType_Enum.JPJob, task.ProcessType)
        Assert.Equal("-site tc10", task.ProcessTaskParameterPacket.ParameterString)
        Assert.Equal("full", task.ProcessTaskParameterPacket.EnvironVars("JM_MODE"))
        Assert.Equal(#1/1/1900#, task.ProcessLastRunStart)
        Assert.Equal(lastEnd, task.ProcessLastRunEnd)
        ' The trimmed name is padded to a fixed width and followed by the trimmed description,
        ' padded as well.
        Assert.Equal("[NightlyImport  import of all sites      ]", task.NameDescriptionForPrint)
        Assert.Equal("[NightlyImport:'import of all sites']", task.ToString())

        Dim started = Now.AddMinutes(-5)
        task.Active = False : task.ProcessState = "running" : task.ProcessLastMsg = "3 of 9" : task.ProcessLastRunStart = started
        task.ProcessLastRunEnd = #1/1/1900#
        task.TaskScheduler_Prop_TransferData_from_Prop_to_DataRow(row, True)
        ' With True, Active and ProcessState are written, while ProcessLastMsg stays DBNull.
        Assert.Equal({False, "running", DBNull.Value}, {row("Active"), row("ProcessState"), row("ProcessLastMsg")})
        task.TaskScheduler_Prop_TransferData_from_Prop_to_DataRow(row, False)
        ' With False, the message and start are written. The #1/1/1900# end does not overwrite the
        ' stored end, so the row keeps lastEnd.
        Assert.Equal({"3 of 9", started, lastEnd}, {row("ProcessLastMsg"), row("ProcessLastRunStart"), row("ProcessLastRunEnd")})
    End Sub

    ''' <summary>
    ''' The process-type texts of the table, an enum name, and text that is no type.
    ''' </summary>
    <Fact>
    Public Sub ProcessTypeText_MapsToType()
        Dim task As New TaskSchedulerDef_cls
        ' Empty text, lower-case "task.job" and unknown text such as "Nightly" all give TaskJob;
        ' the enum name "JPJob" gives JPJob.
        Assert.Equal(TaskSchedulerDef_cls.TaskShedulerProcessType_Enum.TaskJob, task.TaskShedulerProcessTypeStringToEnum(""))
        Assert.Equal(TaskSchedulerDef_cls.TaskShedulerProcessType_Enum.TaskJob, task.TaskShedulerProcessTypeStringToEnum("task.job"))
        Assert.Equal(TaskSchedulerDef_cls.TaskShedulerProcessType_Enum.JPJob, task.TaskShedulerProcessTypeStringToEnum("JPJob"))
        Assert.Equal(TaskSchedulerDef_cls.TaskShedulerProcessType_Enum.TaskJob, task.TaskShedulerProcessTypeStringToEnum("Nightly"))
        task.Name = "AVeryLongTaskNameIndeed"
        ' A name longer than its column is cut and marked with "~", followed by the blank
        ' description column.
        Assert.Equal("[AVeryLongTaskN~                         ]", task.NameDescriptionForPrint)
    End Sub

End Class
