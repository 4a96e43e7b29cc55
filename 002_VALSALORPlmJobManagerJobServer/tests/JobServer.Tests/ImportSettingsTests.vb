Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

Public Class ImportSettingsTests

    ''' <summary>
    ''' Job 1: the import settings as the settings dialog uses them — the DS-type switches decide the
    ''' object types and the TC.SQL lists, the settings go to XML and come back, a reset restores the
    ''' defaults.
    ''' </summary>
    <Fact>
    Public Sub ImportSettings_FollowDsTypeSwitches_AndComeBackFromXml()
        ' A new object starts with the NX defaults: nine object types and "'NX'" as the only DS
        ' type.
        Dim settings As New Import_Settings3_cls
        Assert.Equal(9, settings.ObjectTypeLists.TC_Objecttypes.Count)
        Assert.Equal("'NX'", settings.ImpDsTypes)

        ' The type list follows the switches. With NX off and JT and STEP on, it is rebuilt to the
        ' four JT and STEP object types below.
        settings.ImpDsTypeNx = False
        settings.ImpDsTypeJt = True
        settings.ImpDsTypeStep = True
        Assert.Equal({"DIRECTMODEL", "DIRECTMODELASSEMBLY", "STEP", "STEPASSEMBLYFILE"},
                     settings.ObjectTypeLists.TC_Objecttypes.Select(Function(t) t.Name))
        Assert.Equal("DIRECTMODEL,DIRECTMODELASSEMBLY,STEP,STEPASSEMBLYFILE", settings.ObjectTypeLists.ToString())
        Assert.Equal("'JT','STEP'", settings.ImpDsTypes)
        ' A blank type added the way the editor adds one does not change ImpDsTypes, which is
        ' driven by the switches.
        settings.ObjectTypeLists.TC_Objecttypes.Add(New TCDatsetObjectTyp) ' as the object type list editor's Add makes it
        Assert.Equal("'JT','STEP'", settings.ImpDsTypes)
        ' Index 4 is the blank type just added, so the list is back to the four switch-made types
        ' before the TC.SQL lists are read.
        settings.ObjectTypeLists.TC_Objecttypes.RemoveAt(4)
        ' The two TC.SQL lists are derived from the same switches: one gives the dataset type
        ' names, the other the preference values, each quoted and comma-joined.
        Assert.Equal("'STEP','StepAssembly','DirectModel','DirectModelAssembly'", settings.TCSQL_PDATASETTYPE_pdatasettype_name_2SiteDefault)
        Assert.Equal("'JTPART','ConfiguredAssembly','STEP','StepAssemblyFile'", settings.TCSQL_PREF_NAMES_pval_0_2SiteDefault)

        settings.OraOptiHint_useMax_parallel_n = 4
        settings.ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons = {"Replica*"}
        settings.UserAccessRules.Rules.Add(New UserAccessRule With {.RuleName = "r1", .UserNames = {"*"}, .GroupFilterOS = "g1"})
        Dim changed As New List(Of String)
        ' The handler is attached only after the setup above, so only the three assignments below
        ' are recorded.
        AddHandler settings.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        settings.NativeCleanupNonExistingObjects = True
        settings.NativeCleanupNonExistingObjects = False
        settings.NativeNXBOM_DoDataRead = False
        ' Two assignments to NativeCleanupNonExistingObjects give one event. The test expects a
        ' notification only on an actual change, with both properties starting as True.
        Assert.Equal({"NativeCleanupNonExistingObjects", "NativeNXBOM_DoDataRead"}, changed)

        ' The XML round trip must keep the switch-derived values, the edited type list, the arrays
        ' and the nested access rules.
        Dim back = Import_Settings3_cls.GetFromXmlData(settings.GetAsXml())
        Assert.Equal("'JT','STEP'", back.ImpDsTypes)
        Assert.Equal(4, back.ObjectTypeLists.TC_Objecttypes.Count)
        ' After loading, Items has the same count as TC_Objecttypes, so the two views of the list
        ' agree.
        Assert.Equal(4, back.ObjectTypeLists.Items.Count)
        Assert.Equal(4, back.OraOptiHint_useMax_parallel_n)
        Assert.Equal({"Replica*"}, back.ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons)
        Assert.Equal("g1", back.UserAccessRules.Rules.Single().GroupFilterOS)
        Assert.False(back.NativeCleanupNonExistingObjects)
        Assert.False(back.NativeNXBOM_DoDataRead)

        ' A reset goes back to the constructor's values, including zero for the hint and Nothing
        ' for the exclude list.
        back.ResetToDefaultValues()
        Assert.Equal("'NX'", back.ImpDsTypes)
        Assert.Equal(9, back.ObjectTypeLists.TC_Objecttypes.Count)
        Assert.Equal(0, back.OraOptiHint_useMax_parallel_n)
        Assert.Null(back.ImpMultiSiteEXludeSideIdOnExportRecodesExportReasons)

        ' Unreadable stored settings give the defaults.
        Assert.Equal("'NX'", Import_Settings3_cls.GetFromXmlData("<no settings").ImpDsTypes)
    End Sub

    ''' <summary>
    ''' Job 1: the script settings, a task's parameter packet and the import-control summary, each
    ''' as its XML or text.
    ''' </summary>
    <Fact>
    Public Sub GenericSettings_TaskPacket_AndImportControlSummary()
        ' Only one of the scripts is set; the round trip must keep the others as Nothing rather
        ' than empty definitions.
        Dim scripts As New GenericSystemSettings_cls With {
            .Script_ImportUpdateMetaDataScript = New GenericScript_Def With {.Script = "meta.vbs", .Params = "-all"}}
        Dim scriptsBack = GenericSystemSettings_cls.GetFromXmlData(scripts.GetAsXml())
        Assert.Equal("meta.vbs", scriptsBack.Script_ImportUpdateMetaDataScript.Script)
        Assert.Equal("-all", scriptsBack.Script_ImportUpdateMetaDataScript.Params)
        Assert.Null(scriptsBack.Script_GenericDataSourceCheck)
        ' Unreadable XML still yields an object, not Nothing.
        Assert.NotNull(GenericSystemSettings_cls.GetFromXmlData("<broken"))

        Dim vars As New Hashtable From {{"Ugii_Base_Dir", "/opt/nx"}, {"JM_SITE", "tc10"}}
        ' A packet carries the parameter string together with a table of environment variables.
        Dim packet As New TaskParameterPacket("-job import -site tc10", vars)
        Dim packetBack = TaskParameterPacket.DeSerialize(packet.Serialize())
        Assert.Equal("-job import -site tc10", packetBack.ParameterString)
        ' The variable stored as "Ugii_Base_Dir" is found under "UGII_BASE_DIR" after the round
        ' trip, so lookups do not depend on the name's case.
        Assert.Equal("/opt/nx", packetBack.EnvironVars("UGII_BASE_DIR"))
        Assert.Equal("tc10", packetBack.EnvironVars("JM_SITE"))
        ' An empty string gives a packet with an empty variable table, not Nothing.
        Assert.Empty(TaskParameterPacket.DeSerialize("").EnvironVars)

        Dim current As New TaskParameterPacket
        ' SetEnvironVars fills the table from the current process environment.
        current.SetEnvironVars()
        Assert.Equal(Environment.GetEnvironmentVariable("PATH"), current.EnvironVars("PATH"))

        Dim control As New ImportControlSettings_cls
        ' The default summary names the type, method and condition, with an open date range.
        Assert.Equal("Type:Undefined // Methode:ImportUpdate // Cond:by.LastModDate // [begin->to:newest]", control.ToString())
        Dim begin = Today.AddDays(-30)
        control.ImportDateBegin = begin
        ' Once a start date is set, the range text shows it as dd.MM.yyyy after "lmod. from:".
        Assert.Equal($"[lmod. from:{begin:dd.MM.yyyy}->to:newest]", control.SettingsInfoDateBegin)
    End Sub

End Class
