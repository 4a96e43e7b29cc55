Imports System.ComponentModel
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig
Imports Xunit

''' <summary>
''' The settings as a PropertyGrid reads them: each property's TypeConverter gives the collapsed
''' row's text and, expanded, its sub-properties.
''' </summary>
Public Class ConvertersTests

    ''' <summary>
    ''' The test reads the settings the way a PropertyGrid does: through TypeDescriptor and each
    ''' property's TypeConverter, not through the ProcessGroup members directly.
    ''' </summary>
    <Fact>
    Sub ProcessGroupRow_ShowsSummaryLinesAndExpandsInPropertyOrder()
        Dim group As New ProcessGroup("ProcStateCol01") With {.Name = "Export", .Active = True, .AvailableInJobPlaner = True}
        group.StatusConfig.JobPlanerObjectStatusSetTo = "R"
        ' The filter values "." and ".." are not shown as typed: the JobPlanerSettings text below
        ' expects them as the UGMASTER object type filter and as a reference to ObjectFilter.
        group.JobPlanerSettings.ObjectFilter = "."
        group.JobPlanerSettings.AutoSelectObjects = ".."
        Dim settings As New ProcessGroupSettings(New ProcessGroups From {group})

        ' The first group of the settings is exposed as property ProcessGroup01; its converter
        ' gives the collapsed row text, which is the name followed by the flags in parentheses.
        Dim row = TypeDescriptor.GetProperties(settings)("ProcessGroup01")
        Assert.Equal("Export (active, JobPlaner)", row.Converter.ConvertToString(row.GetValue(settings)))

        ' The expected sub-properties come in the order listed here, not sorted by name, which is
        ' the order the grid shows when the row is expanded.
        Dim subRows = row.Converter.GetProperties(Nothing, group, {BrowsableAttribute.Yes})
        Assert.Equal({"Name", "Description", "Active", "SavedSettingsGroup", "ProcStates", "ColumnDefinitions", "StatusConfig",
                      "AvailableInJobPlaner", "JobPlanerSettings", "ParameterConfiguration", "UserAccessRules", "UserAccessOk", "UserAccessMsg"},
                     subRows.Cast(Of PropertyDescriptor).Select(Function(pd) pd.Name))
        ' Only the status to set was given; the If list D;N;W and the NOT-if list A are what an
        ' untouched StatusConfig reports.
        Assert.Equal("Set P.Stat=[R] - If P.Stat=[D;N;W] - NOT if P.Stat=[A] - ",
                     subRows("StatusConfig").Converter.ConvertToString(group.StatusConfig))
        Assert.Equal("Obj.Filter:[ObjectType='UGMASTER'] - AutoSel:Obj.:[=ObjectFilter] - AutoStart Now:[False] - ",
                     subRows("JobPlanerSettings").Converter.ConvertToString(group.JobPlanerSettings))
        Assert.Equal({"ObjectFilter", "AutoSelectObjects", "StartDateTimeSetNow"},
                     subRows("JobPlanerSettings").Converter.GetProperties(Nothing, group.JobPlanerSettings, {BrowsableAttribute.Yes}).Cast(Of PropertyDescriptor).Select(Function(pd) pd.Name))

        ' Inactive and not in the planner; an attribute column definition as its one line.
        group.Active = False
        group.AvailableInJobPlaner = False
        ' With both flags cleared only "(inactive)" remains; the JobPlaner mark appears only while
        ' AvailableInJobPlaner is True.
        Assert.Equal("Export (inactive)", row.Converter.ConvertToString(group))
        Dim attrDef As New ObjectAttrDef_cls With {.Number = 3, .Name = "Weight", .Descript = "kg", .Activ = True}
        ' Number 3 is shown zero-padded to two digits, and the boolean goes through BoolToTxt, so
        ' the expected text follows that helper rather than a fixed word.
        Assert.Equal("O.Attr.03 (Weight) [Descr:kg][Activ:" & VALSALOR.Tools.JF_Tools.BoolToTxt(True) & "]", New ObjectAttrDefConverter().ConvertToString(attrDef))
    End Sub

End Class
