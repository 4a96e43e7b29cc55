Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Windows.Forms.Design
Imports System.Xml.Linq
Imports VALSALOR.PlmJobManager.JobServer.SubActions
Imports Xunit

''' <summary>
''' The factory keeps the first dll it finds and its types for the whole process, so the test
''' classes that reach it share this collection. Before any of them runs, the actions are asked
''' for with a folder that holds no tools dll, as a drop-down opened before the tools folder is set.
''' </summary>
<CollectionDefinition("CmdToolsLib")>
Public Class CmdToolsLibCollection
    Implements ICollectionFixture(Of ActionsBeforeToolsFolderSet)
End Class

''' <summary>
''' xUnit builds this fixture once for the collection, before constructing any test class in it. So
''' GetActions runs here before the shared constructor of SubActionsTests sets
''' BinPublic_ClientServer_DP, and the empty folder holds no tools dll.
''' </summary>
Public Class ActionsBeforeToolsFolderSet
    Public ReadOnly Actions As List(Of String) = SubActionSettingsFactory_cls.GetActions(TestSupport.NewTempDir())
End Class

''' <summary>
''' Sub-actions of the command-line tools, read from the stand-in JobManager.CmdToolsLib.dll, in
''' the one folder set up here, as the host program sets BinPublic_ClientServer_DP.
''' </summary>
<Collection("CmdToolsLib")>
Public Class SubActionsTests

    ''' <summary>
    ''' This field is Shared, so the dll copy and the static folder setting happen once per process.
    ''' That matches the factory, which keeps the first dll it loads.
    ''' </summary>
    Private Shared ReadOnly BinPublic_DP As String
    Private ReadOnly ActionsBefore As ActionsBeforeToolsFolderSet

    Public Sub New(actionsBefore_p As ActionsBeforeToolsFolderSet)
        ActionsBefore = actionsBefore_p
    End Sub

    ''' <summary>
    ''' Builds BinPublic\CmdTools with the dll copied from the test output folder. File.Copy throws
    ''' if the dll was not built next to the tests.
    ''' </summary>
    Shared Sub New()
        BinPublic_DP = Path.Combine(TestSupport.NewTempDir(), "BinPublic")
        Dim tools_DP = Path.Combine(BinPublic_DP, "CmdTools")
        Directory.CreateDirectory(tools_DP)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JobManager.CmdToolsLib.dll"), Path.Combine(tools_DP, "JobManager.CmdToolsLib.dll"))
        ' Settings objects created later take no folder, so they read their actions through this
        ' static setting.
        SubActionSettings_cls.BinPublic_ClientServer_DP = BinPublic_DP
    End Sub

    ''' <summary>
    ''' Gives Nothing when the object has no property of that name, which the tests use to check
    ''' that a parameter is absent.
    ''' </summary>
    Private Shared Function GridProperty(obj As Object, name As String) As PropertyDescriptor
        Return TypeDescriptor.GetProperties(obj)(name)
    End Function

    <Fact>
    Public Sub Factory_ReadsActionsSubActionsAndParametersFromTheToolsDll()
        ' The early call gave an empty list rather than an exception, and the next call with the
        ' real folder still finds the actions.
        Assert.Empty(ActionsBefore.Actions)
        ' The actions are expected in alphabetical order, not in the order the action classes are
        ' declared in the dll.
        Assert.Equal({"FileCopy", "LogCleanup", "ReportExport"}, SubActionSettingsFactory_cls.GetActions(BinPublic_DP))
        ' Sub-actions are the enum member names in declaration order.
        Assert.Equal({"CopyFiles", "MoveFiles"}, SubActionSettingsFactory_cls.GetSubactions("FileCopy", BinPublic_DP))

        ' No folder is passed: the parameters come from the dll the factory already loaded.
        Dim rows = SubActionSettingsFactory_cls.SubActionParametersGet("FileCopy", "CopyFiles").ToList()
        ' Order and global flag come from SubActionParameterNamesGet: three common rows, Overwrite
        ' for CopyFiles only, then LogFile marked global.
        Assert.Equal({"SourceFolder", "TargetFolder", "FileMask", "Overwrite", "LogFile"}, rows.Select(Function(r) r.ParameterName))
        Assert.Equal({False, False, False, False, True}, rows.Select(Function(r) r.IsGlobalParameter))
        Assert.DoesNotContain("Overwrite", SubActionSettingsFactory_cls.SubActionParametersGet("FileCopy", "MoveFiles").Select(Function(r) r.ParameterName))

        Dim params = SubActionSettingsFactory_cls.SubActionParametersObjGet("FileCopy", "CopyFiles")
        Dim target = GridProperty(params, "TargetFolder")
        Assert.Equal("Target folder", target.DisplayName)
        ' Contains rather than Equal, since the grid description may carry more than the attribute
        ' text.
        Assert.Contains("Folder the files are written to.", target.Description)
        Assert.IsType(Of FolderNameEditor)(target.GetEditor(GetType(UITypeEditor)))
        ' TargetFolder has no default, so its value starts as Nothing.
        Assert.Null(target.GetValue(params))
        Assert.Equal("*.*", GridProperty(params, "FileMask").GetValue(params))
        ' Defaults are held as text, so the Boolean default False reads back as "False".
        Assert.Equal("False", GridProperty(params, "Overwrite").GetValue(params))
        ' LogFile is a global parameter: its attributes come from CLAGlobal.
        Assert.Equal("Log file", GridProperty(params, "LogFile").DisplayName)
    End Sub

    <Fact>
    Public Sub Settings_SavedAndReadBackWithTheirParameterValues()
        Dim jobRoot_DP = TestSupport.NewTempDir()
        ' SubActionSettingsDir_DP is shared state. It points to an Export subfolder, so the lookup
        ' from the job root has to search below it to find the file.
        SubActionSettings_cls.SubActionSettingsDir_DP = Path.Combine(jobRoot_DP, SubActionSettings_cls.SubActionSettingsDir_D, "Export")
        Directory.CreateDirectory(SubActionSettings_cls.SubActionSettingsDir_DP)

        Dim settings As New SubActionSettings_cls With {.Name = "Weekly report", .Notes = "for the office"}
        ' Setting the action also selects its first sub-action, ExportCsv, and builds that
        ' sub-action's parameters.
        settings.ActionPropertyGrid = "ReportExport"
        Assert.Equal("ExportCsv", settings.SubactionPropertyGrid)
        GridProperty(settings.Parameters, "ReportFile").SetValue(settings.Parameters, "C:\Reports\week.csv")
        ' The file name is built from name, action and sub-action: "Weekly
        ' report_#ReportExport_#ExportCsv.xml" in SubActionSettingsDir_DP.
        settings.SaveAsXml(settings.XmlFile_DPNE)

        Dim found_DPNE = SubActionSettings_cls.SettingsXmlFileDPNEGet(settings.XmlFile_NE, jobRoot_DP)
        Assert.Equal(Path.Combine(SubActionSettings_cls.SubActionSettingsDir_DP, "Weekly report_#ReportExport_#ExportCsv.xml"), found_DPNE)

        Dim read = SubActionSettings_cls.ReadFromXml(found_DPNE)
        Assert.Equal({"Weekly report", "for the office", "ReportExport", "ExportCsv"}, {read.Name, read.Notes, read.Action, read.Subaction})
        Assert.Equal("C:\Reports\week.csv", GridProperty(read.Parameters, "ReportFile").GetValue(read.Parameters))
        ' Each parameter gives a "-Name" entry and its value, in parameter order. The unset
        ' LogFile gives "", and Verbose gives its default "False".
        Assert.Equal({"-ReportFile", "C:\Reports\week.csv", "-Separator", ";", "-LogFile", "", "-Verbose", "False"}, read.ParamListOfStringGet())

        Dim copy = DirectCast(read.Clone(), SubActionSettings_cls)
        ' Clone copies the parameter object instead of sharing it, yet yields the same argument
        ' list.
        Assert.NotSame(read.Parameters, copy.Parameters)
        Assert.Equal(read.ParamListOfStringGet(), copy.ParamListOfStringGet())

        ' Setting the serialized text replaces the parameters: afterwards only the two named lines
        ' appear, with Separator now ",".
        read.SerializedParameters = "ReportFile:C:\Reports\week.csv" & vbCrLf & "Separator:," & vbCrLf
        Assert.Equal({"-ReportFile", "C:\Reports\week.csv", "-Separator", ","}, read.ParamListOfStringGet())
    End Sub

    <Fact>
    Public Sub Parameters_ParsedFromXmlAndTheirValuesWrittenAsNameValueLines()
        ' Each Parameter needs a Name attribute. An editor is named by namespace, type name and
        ' assembly in EditorBaseType and EditorType.
        Dim xml = XElement.Parse(
            "<Parameters>" &
            "<Parameter Name=""Mode""><DisplayName>Mode</DisplayName><Description>How to copy.</Description><DefaultValue>fast</DefaultValue></Parameter>" &
            "<Parameter Name=""Target""><DisplayName>Target folder</DisplayName>" &
            "<EditorBaseType><Namespace>System.Drawing.Design</Namespace><Name>UITypeEditor</Name><AssemblyName>System.Drawing, Version=4.0.0.0</AssemblyName></EditorBaseType>" &
            "<EditorType><Namespace>System.Windows.Forms.Design</Namespace><Name>FolderNameEditor</Name><AssemblyName>System.Design</AssemblyName></EditorType></Parameter>" &
            "</Parameters>")
        Dim params = SubActionParameters.ParseFromXml(xml)

        Dim target = GridProperty(params, "Target")
        Assert.Equal("Target folder", target.DisplayName)
        Assert.IsType(Of FolderNameEditor)(target.GetEditor(GetType(UITypeEditor)))
        ' The default value is appended to the description on a new line.
        Assert.Equal("How to copy." & Environment.NewLine & "Default: fast", GridProperty(params, "Mode").Description)
        target.SetValue(params, "D:\Out")
        ' One "Name:value" line per parameter, in XML order, each ended by Environment.NewLine;
        ' Mode keeps its default.
        Assert.Equal("Mode:fast" & Environment.NewLine & "Target:D:\Out" & Environment.NewLine, params.SerializeParameterValuesToString())

        Dim again = SubActionParameters.ParseFromXml(xml)
        ' Names match regardless of case, so "mode" sets Mode, and the output keeps the declared
        ' name. The last line needs no line break.
        again.DeserializeParameterValuesFromString("mode:slow" & Environment.NewLine & "Target:D:\Out")
        Assert.Equal("Mode:slow" & Environment.NewLine & "Target:D:\Out" & Environment.NewLine, again.SerializeParameterValuesToString())
        ' CRLF-ended lines are read as well.
        again.DeserializeParameterValuesFromString("Mode:fast" & vbCrLf & "Target:E:\In" & vbCrLf)
        Assert.Equal("Mode:fast" & Environment.NewLine & "Target:E:\In" & Environment.NewLine, again.SerializeParameterValuesToString())
    End Sub

    <Fact>
    Public Sub Settings_ChangingActionOrSubActionRenewsParameters_UnknownNamesGiveNone()
        Dim settings As New SubActionSettings_cls With {.Name = "Copy"}
        settings.ActionPropertyGrid = "FileCopy"
        GridProperty(settings.Parameters, "SourceFolder").SetValue(settings.Parameters, "C:\In")
        ' Changing the sub-action builds new parameters. The SourceFolder value set before is
        ' lost, and Overwrite, which MoveFiles lacks, has no property.
        settings.SubactionPropertyGrid = "MoveFiles"
        Assert.Null(GridProperty(settings.Parameters, "SourceFolder").GetValue(settings.Parameters))
        Assert.Null(GridProperty(settings.Parameters, "Overwrite"))
        settings.ActionPropertyGrid = "LogCleanup"
        ' A new action selects its first sub-action, DeleteOldLogs, whose KeepDays default 30
        ' reads back as text.
        Assert.Equal("DeleteOldLogs", settings.SubactionPropertyGrid)
        Assert.Equal("30", GridProperty(settings.Parameters, "KeepDays").GetValue(settings.Parameters))

        ' An unknown sub-action leaves no parameter object at all.
        settings.SubactionPropertyGrid = "NoSuchSubAction"
        Assert.Null(settings.Parameters)
        ' An unknown or missing action gives Nothing rather than an exception.
        Assert.Null(SubActionSettingsFactory_cls.SubActionParametersGet("NoSuchAction", "CopyFiles"))
        Assert.Null(SubActionSettingsFactory_cls.SubActionParametersGet(Nothing, "CopyFiles"))

        Dim jobRoot_DP = TestSupport.NewTempDir()
        ' If no settings file of that name exists under the job root, the result is an empty path.
        Assert.Equal("", SubActionSettings_cls.SettingsXmlFileDPNEGet("missing.xml", jobRoot_DP))
        ' A missing file still gives a settings object, only with its Name unset.
        Assert.Null(SubActionSettings_cls.ReadFromXml(Path.Combine(jobRoot_DP, "missing.xml")).Name)
    End Sub

    <Fact>
    Public Sub Parameters_NeedUniqueNames_ResetToDefault_ReportChanges()
        ' A Parameter without Name throws ArgumentNullException; two with the same Name throw
        ' InvalidOperationException.
        Assert.Throws(Of ArgumentNullException)(Sub() SubActionParameters.ParseFromXml(XElement.Parse("<Parameters><Parameter><DefaultValue>1</DefaultValue></Parameter></Parameters>")))
        Assert.Throws(Of InvalidOperationException)(Sub() SubActionParameters.ParseFromXml(XElement.Parse("<Parameters><Parameter Name=""A"" /><Parameter Name=""A"" /></Parameters>")))

        Dim params = SubActionParameters.ParseFromXml(XElement.Parse("<Parameters><Parameter Name=""Level""><DefaultValue>3</DefaultValue></Parameter></Parameters>"))
        Dim level = GridProperty(params, "Level")
        ' Without editor elements the property has no editor.
        Assert.Null(level.GetEditor(GetType(UITypeEditor)))
        Dim changed As New List(Of String)
        ' The list records every PropertyChanged name in the order raised.
        AddHandler params.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        level.SetValue(params, "5")
        ' ShouldSerializeValue is true once the value differs from the default "3".
        Assert.True(level.ShouldSerializeValue(params))
        level.ResetValue(params)
        ' Resetting restores the default, so ShouldSerializeValue turns false.
        Assert.False(level.ShouldSerializeValue(params))
        ' SetValue and ResetValue each raise two events: first "Value", then the parameter's name.
        Assert.Equal({"Value", "Level", "Value", "Level"}, changed)
        ' After the reset, the default is what gets written.
        Assert.Equal("Level:3" & Environment.NewLine, params.SerializeParameterValuesToString())
    End Sub

End Class
