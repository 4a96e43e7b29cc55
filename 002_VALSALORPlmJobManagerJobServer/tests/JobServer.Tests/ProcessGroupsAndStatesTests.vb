Imports System.ComponentModel
Imports System.Drawing
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig
Imports VALSALOR.PlmJobManager.JobServer.ProcessState
Imports VALSALOR.Tools
Imports Xunit

''' <summary>
''' Process groups over a ProcessGroups list (grid properties, masks, swap, job control rules,
''' user access) and the process states with their colours.
''' </summary>
Public Class ProcessGroupsAndStatesTests

    ''' <summary>
    ''' The 22 groups 01..20, Mc and Rf, listed out of order; group 03 is "Export", sets new objects
    ''' to "A" and is offered in the JobPlaner.
    ''' </summary>
    Private Shared Function GroupsGet() As ProcessGroups
        ' Rf and Mc come first, then 20 down to 01, so lookups cannot rely on the list order.
        Dim cols As New List(Of String) From {"ProcStateColRf", "ProcStateColMc"}
        For i = 20 To 1 Step -1
            cols.Add("ProcStateCol" & i.ToString("00"))
        Next
        Dim groups As New ProcessGroups
        For Each col In cols
            ' Substring(12) drops the 12-character "ProcStateCol", which names the groups
            ' G01..G20, GMc and GRf.
            groups.Add(New ProcessGroup(col) With {.Name = "G" & col.Substring(12)})
        Next
        With groups.Find(Function(g) g.ProcStateCol = "ProcStateCol03")
            .Name = "Export"
            .Active = True
            .AvailableInJobPlaner = True
            ' The leading space is not kept: the mask shows A in group 03's slot.
            .StatusConfig.JobServerObjectImportNewStatusSetTo = " A"
            ' The converter summary further down shows these as ObjectType='UGMASTER' and
            ' =ObjectFilter.
            .JobPlanerSettings.ObjectFilter = "."
            .JobPlanerSettings.AutoSelectObjects = ".."
        End With
        ' This is longer than the 10-character mask slot, so the mask holds MULTISITEC.
        groups.Find(Function(g) g.ProcStateCol = "ProcStateColMc").StatusConfig.JobServerObjectImportNewStatusSetTo = "MULTISITECHECK"
        Return groups
    End Function

    <Fact>
    Public Sub ProcessGroupSettings_FindsGroupsBuildsMasksAndSwaps()
        Dim settings As New ProcessGroupSettings(GroupsGet())

        Assert.Equal("Export", settings.ProcessGroup03.Name)
        Assert.Equal("G20", settings.ProcessGroup20.Name)
        Assert.Equal("GMc", settings.ProcessGroupMc.Name)
        Assert.Equal("GRf", settings.ProcessGroupRf.Name)
        ' Lookup ignores letter case and accepts either a string or a ProcStateCol.
        Assert.Same(settings.ProcessGroup05, settings.ProcessGroup_FindByProcStateCol("procstatecol05"))
        Assert.Same(settings.ProcessGroupRf, settings.ProcessGroup_FindByProcStateCol(New ProcStateCol("ProcStateColRf")))
        Assert.Null(settings.ProcessGroup_FindByProcStateCol("ProcStateCol21"))

        ' 22 masks of 10 characters in the order 01..20, Mc, Rf.
        Dim newMask = settings.ImportObjectNewProcStateMask
        ' 22 slots of 10 characters make 220. Slots 0-3 are groups 01..04 with N, N, A and N, and
        ' Mc and Rf start at position 200.
        Assert.Equal(220, newMask.Length)
        Assert.Equal("N         N         A         N         ", newMask.Substring(0, 40))
        Assert.Equal("MULTISITECN         ", newMask.Substring(200))
        ' The update mask has "-" in every one of the 22 slots.
        Assert.Equal(String.Concat(Enumerable.Repeat("-         ", 22)), settings.ImportObjectUpdProcStateMask)

        ' Group 03 and Mc change columns, so the grid slots and mask positions follow.
        Dim export = settings.ProcessGroup03
        ' After the swap the Export object sits in the Mc property, and the masks move with it:
        ' MULTISITEC at 20 and A at 200.
        Assert.True(settings.ProcessGroupSwap("ProcStateCol03", "ProcStateColMc"))
        Assert.Same(export, settings.ProcessGroupMc)
        Assert.Equal("GMc", settings.ProcessGroup03.Name)
        Assert.Equal("MULTISITEC", settings.ImportObjectNewProcStateMask.Substring(20, 10))
        Assert.Equal("A         ", settings.ImportObjectNewProcStateMask.Substring(200, 10))
        ' A swap with an unknown column answers False, changes nothing and leaves no temporary
        ' column name behind.
        Assert.False(settings.ProcessGroupSwap("ProcStateCol03", "ProcStateCol99"))
        Assert.Equal("GMc", settings.ProcessGroup03.Name)
        Assert.Null(settings.ProcessGroup_FindByProcStateCol("ProcStateCol03tmp"))
        ' One column named twice, in other letter case: the group keeps it.
        Dim group05 = settings.ProcessGroup05
        ' The same column in two letter cases answers True, and the group stays where it was.
        Assert.True(settings.ProcessGroupSwap("ProcStateCol05", "procstatecol05"))
        Assert.Same(group05, settings.ProcessGroup05)

        ' The summary lines the property grid shows for a group and its nested settings.
        Dim groupProp = TypeDescriptor.GetProperties(settings)("ProcessGroupMc")
        ' The group summary shows the name, the active state, and JobPlaner when the group is
        ' offered there.
        Assert.Equal("Export (active, JobPlaner)", groupProp.Converter.ConvertToString(export))
        Assert.Equal("GMc (inactive)", TypeDescriptor.GetProperties(settings)("ProcessGroup03").Converter.ConvertToString(settings.ProcessGroup03))
        Dim groupProps = TypeDescriptor.GetProperties(export)
        ' The status summary is built from the JobPlaner set-to value and the allow and NOT lists,
        ' each followed by " - ".
        Assert.Equal("Set P.Stat=[A] - If P.Stat=[D;N;W] - NOT if P.Stat=[A] - ", groupProps("StatusConfig").Converter.ConvertToString(export.StatusConfig))
        Assert.Equal("Obj.Filter:[ObjectType='UGMASTER'] - AutoSel:Obj.:[=ObjectFilter] - AutoStart Now:[False] - ", groupProps("JobPlanerSettings").Converter.ConvertToString(export.JobPlanerSettings))
        ' ToString uses the group's current column, Mc after the swap, and adds (JP) for
        ' JobPlaner.
        Assert.Equal("P.Mc [Export](JP)", export.ToString)
    End Sub

    <Fact>
    Public Sub JobControlRule_FollowsItsProcessGroup()
        Dim settings As New ProcessGroupSettings(GroupsGet())
        Dim rule As New JobControlRule_cls(settings)
        ' With no column set yet, the rule has no group.
        Assert.Null(rule.ProcessGroup)

        rule.ProcStateCol = "ProcStateCol03"
        Assert.Same(settings.ProcessGroup03, rule.ProcessGroup)
        ' The rule's own text has no brackets; the shared helper puts the group name in brackets.
        Assert.Equal("P.03 Export", rule.ProcStateColDisplayText)
        Assert.Equal("P.03 [Export]", JobControlRule_cls.JobControl_ProcStateCol_GetProcStateColDisplayText(settings.ProcessGroups, "ProcStateCol03"))
        ' Rf marks a refile rule and Mc a multi-site check rule; 03 is neither.
        Assert.False(rule.RouleIs_RefileRoule)
        rule.ProcStateCol = "ProcStateColRf"
        Assert.Same(settings.ProcessGroupRf, rule.ProcessGroup)
        Assert.True(rule.RouleIs_RefileRoule)
        Assert.False(rule.RouleIs_MultiSiteCheckRoule)
        rule.ProcStateCol = "ProcStateColMc"
        Assert.True(rule.RouleIs_MultiSiteCheckRoule)

        ' The enums as stored text: a name sets the member, empty or unknown text the default.
        rule.SelObjectsBy_ObjectClass_Enum_AsString = "IR"
        Assert.Equal(ObjectClass_enum.IR, rule.SelObjectsBy_ObjectClass_enum)
        ' Drawing is not an ObjectClass_enum member, so the class falls back to unknown.
        rule.SelObjectsBy_ObjectClass_Enum_AsString = "Drawing"
        Assert.Equal("unknown", rule.SelObjectsBy_ObjectClass_Enum_AsString)
        rule.SelObjectsBy_ObjectSpecSelRule_Enum_AsString = "DS_of_IR"
        Assert.Equal(SelObjectsBy_ObjectSpecSelRule_enum.DS_of_IR, rule.SelObjectsBy_ObjectSpecSelRule_enum)
        ' Empty text gives NotInUse, and so does ITEM+IR below, which is not a member name.
        rule.SelObjectsBy_ObjectSpecSelRule_Enum_AsString = ""
        Assert.Equal(SelObjectsBy_ObjectSpecSelRule_enum.NotInUse, rule.SelObjectsBy_ObjectSpecSelRule_enum)
        rule.AddAdditional_Data_Enum_AsString = "ITEM_IR"
        Assert.Equal(AddAdditional_Data_enum.ITEM_IR, rule.AddAdditional_Data_enum)
        rule.AddAdditional_Data_Enum_AsString = "ITEM+IR"
        Assert.Equal(AddAdditional_Data_enum.NotInUse, rule.AddAdditional_Data_enum)

        ' Latest-only and non-latest-only exclude each other when read; 4.0 switches 4.1-4.4 off.
        Dim ext = rule.ExtendedConfig1_Obj
        ext.Objects_RevRuleRank1From = -1
        ext.Objects_RevRuleNonLatestOnly = True
        ext.Objects_RevRuleLatestOnly = True
        Assert.True(ext.Objects_RevRuleLatestOnly)
        Assert.False(ext.Objects_RevRuleNonLatestOnly)
        ' Switching latest-only on also clears the rank that was set to -1 before.
        Assert.Null(ext.Objects_RevRuleRank1From)
        ' Ordering by date and name is on by default.
        Assert.True(ext.JobObjectSelectUseDateNameInOrderBy)
        ' Turning order-by off switches off the assembly structure and dataset type orders;
        ' turning it on again shows the UG master type order on.
        ext.JobObjectSelectUseOrderInOrderBy = False
        Assert.False(ext.JobObjectSelectUseAssembyStructureInOrderBy)
        Assert.False(ext.JobObjectSelectUseDataSetTypeInOrderBy)
        ext.JobObjectSelectUseOrderInOrderBy = True
        Assert.True(ext.JobObjectSelectUseObjectUgMasterTypeInOrderBy)
        ' No extra site definitions are set by default.
        Assert.Empty(ext.JobAddSiteDefOfSiteId)

        ' A reset starts the rule over with a fresh extended config, no column and no filters.
        rule.SelObjectsBy_MinApLevels = 1 : rule.SelObjectsBy_MaxApLevels = 3
        ' The reset also returns the level limits set just before to 0.
        rule.ResetToDefaultVaule()
        Assert.NotSame(ext, rule.ExtendedConfig1_Obj)
        Assert.Equal("", rule.ProcStateCol)
        Assert.Equal(ObjectClass_enum.unknown, rule.SelObjectsBy_ObjectClass_enum)
        Assert.Equal({0, 0}, {rule.SelObjectsBy_MinApLevels, rule.SelObjectsBy_MaxApLevels})
    End Sub

    <Fact>
    Public Sub StatusConfig_DefaultsAndAllowedStatus()
        Dim settings As New ProcessGroupSettings(GroupsGet())
        Dim sc = settings.ProcessGroup01.StatusConfig
        ' Defaults: the JobPlaner sets A, allows D;N;W and refuses A; new imports get N and
        ' updates get -.
        Assert.Equal({"A", "D;N;W", "A", "N", "-"}, {sc.JobPlanerObjectStatusSetTo, sc.JobPlanerObjectStateChangeAllowIfStatusIsLike, sc.JobPlanerObjectStateChangeAllowIfStatusIsNOTLike, sc.JobServerObjectImportNewStatusSetTo, sc.JobServerObjectImportUpdateStatusSetTo})
        ' UG master parts are handled before non-master parts by default.
        Assert.Equal(TriState.True, sc.JobServerObject_UGMaster_Befor_UGNonMaster)

        ' Defaults: D, N and W may change, A (NOT list) and P (in no list) may not.
        Assert.True(sc.CheckIfStatusIsAllowed("n"))
        Assert.True(sc.CheckIfStatusIsAllowed("W"))
        Assert.False(sc.CheckIfStatusIsAllowed("A"))
        Assert.False(sc.CheckIfStatusIsAllowed("P"))

        ' The NOT list wins over the allow list; patterns split on ";" and ",".
        sc.JobPlanerObjectStateChangeAllowIfStatusIsLike = "*"
        ' The empty entries from ";;" block nothing, since D.OK still passes with * as the allow
        ' list; X* catches x.plm.err in any case.
        sc.JobPlanerObjectStateChangeAllowIfStatusIsNOTLike = "X*,P;;"
        Assert.False(sc.CheckIfStatusIsAllowed("x.plm.err"))
        Assert.False(sc.CheckIfStatusIsAllowed("P"))
        Assert.True(sc.CheckIfStatusIsAllowed("D.OK"))

        ' Both lists blank: anything but P.
        sc.JobPlanerObjectStateChangeAllowIfStatusIsLike = " "
        sc.JobPlanerObjectStateChangeAllowIfStatusIsNOTLike = " "
        ' With both lists blank, P is still refused, in either letter case.
        Assert.True(sc.CheckIfStatusIsAllowed("A"))
        Assert.False(sc.CheckIfStatusIsAllowed("p"))

        ' The reset restores the allow list and also sets group 03's new-import status back from A
        ' to N, padded to 10 characters.
        settings.StatusConfig_ResetToDefaultValues()
        Assert.Equal("D;N;W", settings.ProcessGroup01.StatusConfig.JobPlanerObjectStateChangeAllowIfStatusIsLike)
        Assert.Equal("N         ", settings.ProcessGroup03.StatusConfig.JobServerObjectImportNewStatusSetToMask)
    End Sub

    <Fact>
    Public Sub UserAccessOk_ExcludeBeforeInclude()
        Dim group As New ProcessGroup("ProcStateCol01")
        ' A group without access rules lets the current user in.
        Assert.True(group.UserAccessOk)

        Dim user = Environment.UserName
        ' The include condition compares the upper-cased current user with =; the exclude
        ' condition is the user's first letter plus * as a like pattern.
        Dim include As New UserAccessRule_cls.EvalValues_cls With {.Name = "me", .Operater = "=", .VarValue = user.ToUpper}
        Dim exclude As New UserAccessRule_cls.EvalValues_cls With {.Name = "not me", .IncludeExclude = UserAccessRule_cls.EvalValues_cls.InclExclude_Enum.Exclude, .VarValue = user.Substring(0, 1) & "*"}
        group.UserAccessRules = New List(Of UserAccessRule_cls) From {
            New UserAccessRule_cls With {.Name = "Users", .AccessConditions = {include}},
            New UserAccessRule_cls With {.Name = "Blocked", .AccessConditions = {exclude}}}

        ' %UserName% is expanded to the current user, and the exclude of the second rule wins.
        Assert.False(group.UserAccessOk)
        ' The message names the rule, the condition, the variable %UserName% and the comparison
        ' made.
        Assert.Equal($"Exclude via: AcR:[Blocked] Cond:[not me VarName:%UserName% /Eval:'{user}' like '{exclude.VarValue}']", group.UserAccessMsg)

        exclude.Active = False
        ' With the exclude switched off, the include rule decides, and its name opens the message.
        Assert.True(group.UserAccessOk)
        Assert.StartsWith("Include via: AcR:[Users] Cond:[me", group.UserAccessMsg)

        include.VarValue = user & "x"
        ' When no rule matches, access is refused and the message says that no rule gave a result.
        Assert.False(group.UserAccessOk)
        Assert.Equal("UserAcces is konfigured but no ACR Returns Result's", group.UserAccessMsg)

        ' Numeric comparisons on a variable's value.
        include.VarNameHasValue = "12"
        include.Operater = ">"
        include.VarValue = "8"
        ' An empty rule in front does not stop the include rule behind it.
        group.UserAccessRules.Insert(0, New UserAccessRule_cls) ' as the collection editor's Add makes it
        Assert.True(group.UserAccessOk)
        include.Operater = "<"
        ' 12 < 8 is false, so access is refused.
        Assert.False(group.UserAccessOk)
    End Sub

    <Fact>
    Public Sub ProcStates_OwnStatesAfterTheCommonOnesAndAsXml()
        ' Five states are given, one of them inactive (Old) and one a separator.
        Dim own As New ProcStates({New ProcState("M", "Manual own"), New ProcState(" - - - mine"), New ProcState("RUN.ERR", "failed"),
                                   New ProcState("Old") With {.Active = False}, New ProcState("A", "auto") With {.CustomForegroundColorHtml = "#102030"}})
        ' Four are kept; the inactive Old is left out.
        Assert.Equal(4, own.Count)

        Dim all = own.IncludingCommon
        ' The common states come first, each block ending in a separator, then the own states. The
        ' own M replaces the common M in place, so only the separator, RUN.ERR and A follow.
        Assert.Equal({"N", "M", "X", "X.PLM.ERR", ProcState.SeaparatorName, "RUN*", "P*", "X*", ProcState.SeaparatorName, "D*", "D*OK", "D*WRN", "D*ERR", ProcState.SeaparatorName, "RUN.ERR", "A"},
                     all.Select(Function(ps) ps.Name).ToArray)
        ' Basic holds the first three common states.
        Assert.Equal({"N", "M", "X"}, own.Basic.Select(Function(ps) ps.Name).ToArray)
        ' Common keeps its own M text, unaffected by the own M.
        Assert.Equal("M (Manual)", own.Common.ElementAt(1).DisplayText)

        Dim found As ProcState = Nothing
        Assert.True(all.TryGet("m", found))
        Assert.Equal("M (Manual own)", found.ToString)
        ' Lookup ignores case and also finds query-only patterns such as RUN*.
        Assert.True(all.TryGet("run*", found))
        Assert.Equal(ProcStateKind.QueryOnly, found.ProcStateKind)
        ' The inactive state is not found.
        Assert.False(all.TryGet("Old", found))

        ' The group settings keep custom colours as HTML in their XML.
        Dim xml = JF_Tools.ObjectToXml(own)
        Assert.Contains("<CustomForegroundColorHtml>#102030</CustomForegroundColorHtml>", xml)
        Dim back = JF_Tools.ObjectFromXml(Of ProcStates)(xml)
        Assert.Equal({"M", ProcState.SeaparatorName, "RUN.ERR", "A"}, back.Select(Function(ps) ps.Name).ToArray)
        Assert.Equal(ProcStateKind.VisualSeparator, back(1).ProcStateKind)
        ' State A read back has a Blue background from its name and the custom foreground #102030
        ' as 16,32,48; it has no custom background.
        Assert.Equal({Color.Blue, Color.FromArgb(16, 32, 48)}, {back(3).BackgroundColor, back(3).ForegroundColor})
        Assert.Equal(Color.Empty, back(3).CustomBackgroundColor)
    End Sub

    <Fact>
    Public Sub ProcState_KindsAndColors()
        Assert.Equal(ProcStateKind.VisualSeparator, New ProcState(" - - - mine").ProcStateKind)
        Assert.Equal(ProcStateKind.QueryOnly, New ProcState("D.?").ProcStateKind)
        Assert.Equal(ProcStateKind.Normal, New ProcState("RUN").ProcStateKind)
        ' Two reads of Separator give objects that are not equal.
        Assert.NotEqual(ProcState.Separator, ProcState.Separator)
        ' = compares by name only and ignores the description.
        Assert.True(New ProcState("RUN", "x") = New ProcState("RUN", "y"))

        ' Colours from the name, the custom colours over them, separators always grey on clear.
        Dim colors = Function(name As String) New ProcState(name).Colors
        ' By name, A1 is blue on white, N light grey on black, P.ERR orange on white, D.ERR red,
        ' D.WRN cyan with black text, D.OK light green, a lone d green-yellow, and RUN white.
        Assert.Equal({Color.Blue, Color.White}, {colors("A1").Background, colors("A1").Foreground})
        Assert.Equal({Color.LightGray, Color.Black}, {colors("N").Background, colors("N").Foreground})
        Assert.Equal({Color.FromArgb(255, 128, 0), Color.White}, {colors("P.ERR").Background, colors("P.ERR").Foreground})
        Assert.Equal(Color.Red, colors("D.ERR").Background)
        Assert.Equal({Color.Cyan, Color.Black}, {colors("D.WRN").Background, colors("D.WRN").Foreground})
        Assert.Equal(Color.LightGreen, colors("D.OK").Background)
        Assert.Equal(Color.GreenYellow, colors("d").Background)
        Assert.Equal(Color.White, colors("RUN").Background)
        ' M and M1 differ: M is Cyan, and M1 is a darker cyan, 0,232,232.
        Assert.Equal({Color.Cyan, Color.FromArgb(0, 232, 232)}, {colors("M").Background, colors("M1").Background})
        Dim common = New ProcStates().Common.ToList
        ' common(3) is X.PLM.ERR, dark red on white; common(5) is RUN*, yellow on black.
        Assert.Equal({Color.FromArgb(192, 0, 0), Color.White}, {common(3).BackgroundColor, common(3).ForegroundColor})
        Assert.Equal({Color.Yellow, Color.Black}, {common(5).BackgroundColor, common(5).ForegroundColor})
        Dim separator = ProcState.Separator
        ' The custom background set on the separator has no effect on its colours.
        separator.CustomBackgroundColor = Color.Red
        Assert.Equal({Color.Transparent, Color.DarkGray}, {separator.BackgroundColor, separator.ForegroundColor})
    End Sub

End Class
