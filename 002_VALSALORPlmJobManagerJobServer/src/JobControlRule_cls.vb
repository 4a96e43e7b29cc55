' Holds one job control rule: the object-selection filters, packet counters, job bookkeeping and
' control flags for a job, plus a nested set of extended options laid out for a property grid. The
' constructor stores the process group settings and then calls ResetToDefaultVaule. That reset
' returns every field to its default, resets the nested interface flags and replaces the extended
' config. The ProcStateCol setter resolves the matching process group through those settings, and
' the refile and multi-site checks compare against them. Enum settings also have string wrappers
' that parse member names and fall back to a neutral member on empty or unknown text. Option
' Compare Text makes every = and <> on strings here case-insensitive, while String.Replace calls
' stay case-sensitive.
Option Compare Text

Imports VALSALOR.PlmJobManager.JobControlCS
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig
Imports VALSALOR.Tools
Imports VALSALOR.PlmJobManager.JobServer.JobControlDBtableReader


''' <summary>
''' Most settings are public fields written directly by callers, and ResetToDefaultVaule is public,
''' so one instance can be reset and filled again for another rule.
''' </summary>
Public Class JobControlRule_cls
    ''' <summary>
    ''' ProcessGroupSettings_Obj is assigned before the reset because the reset assigns
    ''' ProcStateCol, and that setter reads these settings whenever the column name changes.
    ''' </summary>
    Sub New(ByVal ProcessGroupSettings_Obj_p As JobServer.ProcessGroupConfig.ProcessGroupSettings)
        ProcessGroupSettings_Obj = ProcessGroupSettings_Obj_p
        ' On construction the ProcStateCol lookup is skipped, because ProcStateCol_lp already
        ' starts as an empty string, so ProcessGroup stays Nothing until a non-empty column is
        ' set.
        ResetToDefaultVaule()
    End Sub

    ''' <summary>
    ''' Can be called again on a live instance: strings go to empty, counters to 0, enums to their
    ''' neutral member and the interface flags to their own defaults. ExtendedConfig1_Obj is
    ''' replaced, so extended settings held by the previous instance are dropped.
    ''' </summary>
    Public Sub ResetToDefaultVaule()
        JobScriptName = ""
        JobNumberNew = 0
        ' The same fixed early date literal is also the reset value of both last-modified date
        ' filters further down.
        JobStartDateTime = #1/1/1900#
        ObjectsRowCount = 0
        ObjectsSendCountNew = 0
        JobOrder = ""
        JobName = ""

        validForComputer = False
        JobClientJobsMax = -1   '//Recourcen der JobHost Computer    [default]
        JobRuleContinueSearch = True

        JobControlActivInfo = ""
        TimeSchedule = ""

        ' Assigning an empty string runs the ProcStateCol setter. If the previous column was
        ' non-empty, the process group is looked up again for an empty name, and ProcessGroup then
        ' holds whatever that lookup returns.
        ProcStateCol = ""
        SelObjectsBy_ProcStateVal = ""

        SelObjectsBy_ObjectType = ""
        SelObjectsBy_ObjectSpecSelRule_enum = SelObjectsBy_ObjectSpecSelRule_enum.NotInUse
        SelObjectsBy_ObjectSpecSelRule_IncObjTypes = ""
        SelObjectsBy_ObjectSpecSelRule_ProcStateVal = ""

        SelObjectsBy_ObjectClass_enum = ObjectClass_enum.unknown
        SelObjectsBy_ObjectIrType = ""
        SelObjectsBy_UgMasterType = ""
        SelObjectsBy_Volume = ""
        SelObjectsBy_Name = ""
        SelObjectsBy_Group = ""
        SelObjectsBy_Owner = ""
        SelObjectsBy_MultiSiteObjects = JobServer.SelObjectsBy_MultiSObj_enum.S_Obj
        SelObjectsBy_PFM = SelObjectsBy_PFM_enum.PFM_Ignor

        SelObjectsBy_Status = ""
        SelObjectsBy_SaveVersion = ""

        SelObjectsBy_MaxComponents = 0
        SelObjectsBy_MinComponents = 0
        SelObjectsBy_MaxCompCountUnique = 0
        JobPacket_JobSumObjectCount = 0
        JobPacket_JobSumCompCountUnique = 0
        SelObjectsBy_SQLScript_YN = False
        SelObjectsBy_SQLScript_PPNE = ""
        SelObjectsBy_ObjectLastModDateBefor = #1/1/1900#
        SelObjectsBy_ObjectLastModDateAfter = #1/1/1900#
        SelObjectsBy_MaxApLevels = 0
        SelObjectsBy_MinApLevels = 0
        JobResourcePoints = 0
        SelObjectsBy_FsHitCount_YN = False
        JobResult_ProcStateValueRule = ""

        ' Only the ResultBol flag of the existing JobDefDataReadStatus object is cleared; the
        ' object created by its field initializer is kept.
        JobDefDataReadStatus.ResultBol = False
        JobPacket_ContainOnlyObjOfDiffrentI = False

        JobAktive = False

        ' The interface object is reset in place rather than replaced, so any reference already
        ' taken to JobControlInterface sees the defaults.
        JobControlInterface.ResetToDefaultValues()

        AddAdditional_Data_enum = AddAdditional_Data_enum.NotInUse

        ' A fresh ExtendedConfig1_cls applies that class's own defaults, e.g.
        ' JobNewProcessDataHandelMethode = AddEdit2JobNew and all four order-by switches True.
        ExtendedConfig1_Obj = New ExtendedConfig1_cls()
    End Sub

    ''' <summary>
    ''' Add extendet config
    ''' </summary>
    Public Property ExtendedConfig1_Obj As ExtendedConfig1_cls

    ''' <summary>
    ''' Must be set before ProcStateCol changes or the refile and multi-site checks are read, since
    ''' each of them dereferences it.
    ''' </summary>
    Public Property ProcessGroupSettings_Obj As JobServer.ProcessGroupConfig.ProcessGroupSettings

    Public ReadOnly Property JobNameForPrint As String
        Get
            ' Order and name joined by a slash, e.g. JobOrder "10" and JobName "Export" give
            ' "10/Export"; after a reset both are empty and the result is "/".
            Return JobOrder & "/" & JobName
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Lists and debug views of a rule therefore show the same order/name text.
        Return JobNameForPrint
    End Function

    Public Property JobControlActivInfo As String

    Public Property ProcStateCol As String
        Set(JobControl_ProcStateCol_value As String)
            ' The lookup runs only when the new name differs from the stored one. Under Option
            ' Compare Text "procstatecol2" equals "ProcStateCol2", so a change of case alone keeps
            ' the old ProcessGroup but stores the new spelling.
            If JobControl_ProcStateCol_value <> ProcStateCol_lp Then
                ProcessGroup_lp = ProcessGroupSettings_Obj.ProcessGroup_FindByProcStateCol(JobControl_ProcStateCol_value)
            End If
            ProcStateCol_lp = JobControl_ProcStateCol_value
        End Set
        Get
            Return ProcStateCol_lp
        End Get
    End Property


    ''' <summary>
    ''' Read-only view of the group resolved by the ProcStateCol setter; nothing else in this class
    ''' assigns ProcessGroup_lp.
    ''' </summary>
    Public ReadOnly Property ProcessGroup As JobServer.ProcessGroupConfig.ProcessGroup
        Get
            Return ProcessGroup_lp
        End Get
    End Property

    Public ReadOnly Property ProcStateColDisplayText As String
        Get
            ' Strips square brackets from the shared formatter's text, e.g. "P.3 [Export]" becomes
            ' "P.3 Export".
            Return JobControl_ProcStateCol_GetProcStateColDisplayText(Me.ProcessGroupSettings_Obj.ProcessGroups, Me.ProcStateCol).Replace("[", "").Replace("]", "")
        End Get
    End Property

    ''' <summary>
    ''' Scans every group and keeps the text of the last group whose ProcStateCol matches the name
    ''' case-insensitively; with no match, or no groups, the result is an empty string.
    ''' </summary>
    Public Shared Function JobControl_ProcStateCol_GetProcStateColDisplayText(ProcessGroups_p As JobServer.ProcessGroupConfig.ProcessGroups, ProcStateCol_Name As String) As String
        Dim JobControl_ProcStateCol_GetProcStateColDisplayText_lc As String = ""
        For Each PG In ProcessGroups_p
            If PG.ProcStateCol = ProcStateCol_Name Then
                ' Replace is case-sensitive, so "ProcStateCol3" becomes "P.3" while
                ' "procstatecol3" is left unchanged. The text is followed by whatever
                ' StringAddIfNotEmpty builds from " [", the group name and "]".
                JobControl_ProcStateCol_GetProcStateColDisplayText_lc = (PG.ProcStateCol.Replace("ProcStateCol", "P.") & JF_ToolsString.StringAddIfNotEmpty(" [", PG.Name, "]"))
            End If
        Next
        Return JobControl_ProcStateCol_GetProcStateColDisplayText_lc
    End Function

    Public Property SelObjectsBy_ObjectClass_enum As ObjectClass_enum
        Set(JobControl_SelObjectsBy_ObjectClass_enum_value As ObjectClass_enum)
            SelObjectsBy_ObjectClass_enum_lp = JobControl_SelObjectsBy_ObjectClass_enum_value
        End Set
        Get
            Return SelObjectsBy_ObjectClass_enum_lp
        End Get
    End Property

    ''' <summary>
    ''' Name-based access to the object-class filter: the getter returns the member name, and the
    ''' setter parses a name back.
    ''' </summary>
    Public Property SelObjectsBy_ObjectClass_Enum_AsString As String
        Get
            Return SelObjectsBy_ObjectClass_enum.ToString
        End Get
        Set(ByVal value As String)
            Try
                ' An empty string is treated as the unknown member instead of being parsed.
                If value = "" Then
                    value = ObjectClass_enum.unknown.ToString
                End If

                ' Enum.Parse is case-sensitive here and throws on an unrecognised name. The Catch
                ' then sets unknown instead of leaving the previous value in place.
                SelObjectsBy_ObjectClass_enum = [Enum].Parse(GetType(ObjectClass_enum), value)
            Catch ex As Exception
                SelObjectsBy_ObjectClass_enum = ObjectClass_enum.unknown
            End Try
        End Set

    End Property

    ''' <summary>
    ''' Same pattern as the object-class wrapper: empty text or a name that fails to parse both end
    ''' as NotInUse.
    ''' </summary>
    Public Property SelObjectsBy_ObjectSpecSelRule_Enum_AsString As String
        Get
            Return SelObjectsBy_ObjectSpecSelRule_enum.ToString
        End Get
        Set(ByVal value As String)
            Try
                If value = "" Then
                    value = SelObjectsBy_ObjectSpecSelRule_enum.NotInUse.ToString
                End If
                SelObjectsBy_ObjectSpecSelRule_enum = [Enum].Parse(GetType(JobServer.SelObjectsBy_ObjectSpecSelRule_enum), value)
            Catch ex As Exception
                SelObjectsBy_ObjectSpecSelRule_enum = SelObjectsBy_ObjectSpecSelRule_enum.NotInUse
            End Try
        End Set

    End Property

    ''' <summary>
    ''' Same pattern again for the additional-data setting, with NotInUse as the fallback for empty
    ''' or unparsable text.
    ''' </summary>
    Public Property AddAdditional_Data_Enum_AsString As String
        Get
            Return AddAdditional_Data_enum.ToString
        End Get
        Set(ByVal value As String)
            Try
                If value = "" Then
                    value = AddAdditional_Data_enum.NotInUse.ToString
                End If
                AddAdditional_Data_enum = [Enum].Parse(GetType(JobServer.AddAdditional_Data_enum), value)
            Catch ex As Exception
                AddAdditional_Data_enum = AddAdditional_Data_enum.NotInUse
            End Try
        End Set

    End Property
    ''' <summary>
    ''' True when this rule's column equals the refile group's column; the comparison is
    ''' case-insensitive, so "ProcStateCol5" against "procstatecol5" gives True.
    ''' </summary>
    Public ReadOnly Property RouleIs_RefileRoule As Boolean
        Get
            If ProcStateCol = ProcessGroupSettings_Obj.ProcessGroupRf.ProcStateCol Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same test against the multi-site check group's column. A rule whose column matched both
    ''' groups would report True for both checks.
    ''' </summary>
    Public ReadOnly Property RouleIs_MultiSiteCheckRoule As Boolean
        Get
            If ProcStateCol = ProcessGroupSettings_Obj.ProcessGroupMc.ProcStateCol Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Four switches that steer how the job server treats this rule's packet; the outer reset
    ''' clears them in place together with the rule.
    ''' </summary>
    Public Class JobControlInterface_cls
        Private ExcuteJobServerScript_and_ContinueWithNextJobRule_lp As Boolean
        Private JobPaket_SendToJobClient_lp As Boolean
        Public JobPaket_SendToJobClient_AlsoWennObjektPaketEmty_lp As Boolean
        Private SelectObjects_ViaJobRule_lp As Boolean

        Sub New()
            ResetToDefaultValues()
        End Sub

        ''' <summary>
        ''' Defaults: objects are selected via the rule and the packet is sent to a job client.
        ''' Running a server script and continuing with the next rule is off, and so is sending a
        ''' packet that holds no objects.
        ''' </summary>
        Sub ResetToDefaultValues()
            SelectObjects_ViaJobRule = True
            JobPaket_SendToJobClient = True
            ExcuteJobServerScript_and_ContinueWithNextJobRule = False
            JobPaket_SendToJobClient_AlsoWennObjektPaketEmty = False
        End Sub

        Property ExcuteJobServerScript_and_ContinueWithNextJobRule As Boolean
            Get
                Return ExcuteJobServerScript_and_ContinueWithNextJobRule_lp
            End Get
            Set(value As Boolean)
                ExcuteJobServerScript_and_ContinueWithNextJobRule_lp = value
            End Set
        End Property
        Property JobPaket_SendToJobClient As Boolean
            Get
                Return JobPaket_SendToJobClient_lp
            End Get
            Set(value As Boolean)
                JobPaket_SendToJobClient_lp = value
            End Set
        End Property
        Property JobPaket_SendToJobClient_AlsoWennObjektPaketEmty As Boolean
            Get
                Return JobPaket_SendToJobClient_AlsoWennObjektPaketEmty_lp
            End Get
            Set(value As Boolean)
                JobPaket_SendToJobClient_AlsoWennObjektPaketEmty_lp = value
            End Set
        End Property
        Property SelectObjects_ViaJobRule As Boolean
            Get
                Return SelectObjects_ViaJobRule_lp
            End Get
            Set(value As Boolean)
                SelectObjects_ViaJobRule_lp = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' The field initializer runs before the constructor body, so the object already exists when
    ''' ResetToDefaultVaule calls into it.
    ''' </summary>
    Public JobControlInterface As New JobControlInterface_cls

    ''' <summary>
    ''' Starts as an empty string so the first reset, which assigns an empty string, matches it and
    ''' skips the process group lookup.
    ''' </summary>
    Private ProcStateCol_lp As String = ""
    Private ProcessGroup_lp As ProcessGroupConfig.ProcessGroup = Nothing

    Public SelObjectsBy_ProcStateVal As String
    Public SelObjectsBy_ObjectType As String
    ''' <summary>
    ''' These two enum fields are read and written by name through the *_Enum_AsString properties
    ''' above.
    ''' </summary>
    Public SelObjectsBy_ObjectSpecSelRule_enum As JobServer.SelObjectsBy_ObjectSpecSelRule_enum
    Public AddAdditional_Data_enum As JobServer.AddAdditional_Data_enum

    Public SelObjectsBy_ObjectSpecSelRule_IncObjTypes As String
    Public SelObjectsBy_ObjectSpecSelRule_ProcStateVal As String


    ''' <summary>
    ''' Backing field of SelObjectsBy_ObjectClass_enum; its setter stores the value unchanged.
    ''' </summary>
    Private SelObjectsBy_ObjectClass_enum_lp As ObjectClass_enum

    Public SelObjectsBy_ObjectIrType As String
    Public SelObjectsBy_UgMasterType As String
    Public SelObjectsBy_Volume As String
    Public SelObjectsBy_Name As String
    Public SelObjectsBy_Group As String
    Public SelObjectsBy_Owner As String
    Public SelObjectsBy_MultiSiteObjects As JobServer.SelObjectsBy_MultiSObj_enum
    Public SelObjectsBy_PFM As JobServer.SelObjectsBy_PFM_enum

    Public SelObjectsBy_Status As String
    Public SelObjectsBy_SaveVersion As String

    Public SelObjectsBy_MaxComponents As Integer
    Public SelObjectsBy_MinComponents As Integer
    Public SelObjectsBy_MaxCompCountUnique As Integer
    Public JobPacket_JobSumObjectCount As Integer
    Public JobPacket_JobSumCompCountUnique As Integer
    Public SelObjectsBy_SQLScript_YN As Boolean
    Public SelObjectsBy_SQLScript_PPNE As String

    Public SelObjectsBy_ObjectLastModDateBefor As DateTime
    Public SelObjectsBy_ObjectLastModDateAfter As DateTime

    Public SelObjectsBy_MaxApLevels As Integer
    Public SelObjectsBy_MinApLevels As Integer

    Public JobResourcePoints As Integer
    Public SelObjectsBy_FsHitCount_YN As Boolean
    Public JobResult_ProcStateValueRule As String

    Public JobDefDataReadStatus As New JF_Return_cls
    Public JobPacket_ContainOnlyObjOfDiffrentI As Boolean
    Public JobAktive As Boolean  'default='False'

    Public JobScriptName As String
    Public JobNumberNew As Integer
    Public JobStartDateTime As DateTime
    Public ObjectsRowCount As Integer
    Public ObjectsSendCountNew As Integer
    Public JobOrder As String
    Public JobName As String
    Public validForComputer As Boolean
    Public JobClientJobsMax As Integer
    Public JobRuleContinueSearch As Boolean
    Public TimeSchedule As String

    ''' <summary>
    ''' The values are 0, 2 and 3 with no member for 1; a 1 converted to this enum matches no named
    ''' member and prints as "1".
    ''' </summary>
    Public Enum JobProcessDataHandelMethode_Enum
        AddEdit0No = 0          'Keine Prozess Data werden neu angelegt oder geupdated 
        AddEdit2JobNew = 2      'Nur Prozess Data werden neu angelegt oder geupdated (confg item) und für jobs values aktualisiert 
        AddEdit3All = 3         'alle Prozess Data werden neu angelegt oder geupdated 
    End Enum
    ''' <summary>
    ''' Upd3_BeforeAndAfterTheJob is 4, not 3, so any code or stored data that uses the numbers must
    ''' use 4 for this member.
    ''' </summary>
    Public Enum JobObjectDataUpdateMethodes_Enum
        NO = 0
        Upd1_BeforeTheJob = 1
        Upd2_AfterTheJob = 2
        Upd3_BeforeAndAfterTheJob = 4
    End Enum

    ''' <summary>
    ''' Serializable, with DisplayName, Description and Category attributes for a property grid. The
    ''' digit prefixes on category names make the grid's alphabetical sort show the groups as 1, 2,
    ''' 3, 4.
    ''' </summary>
    <Serializable>
    Public Class ExtendedConfig1_cls

        Private Const Category01_RevRule As String = "1 Rev.Rule"
        <System.ComponentModel.DisplayName("1.1: 'select latest only'")>
        <System.ComponentModel.Description("Defines to select only latest (Rev.Rule.Rank.to=0)")>
        <System.ComponentModel.Category(Category01_RevRule)>
        Public Property Objects_RevRuleLatestOnly As Boolean
            Get
                ' Mutual exclusion is applied on read, not on write. While this flag is True, each
                ' read clears NonLatestOnly, the rank range and rank ordering. If both flags were
                ' set True, whichever getter is read first wins: reading this one first makes a
                ' later read of NonLatestOnly return False.
                If Objects_RevRuleLatestOnly_lp = True Then
                    ' This assignment goes through the setter, which only stores the value, so the
                    ' two getters never call each other.
                    Objects_RevRuleNonLatestOnly = False
                    Objects_RevRuleRank1From = Nothing
                    Objects_RevRuleRank2To = Nothing
                    Objects_RevRuleUseRankInOrderBy = False
                End If
                Return Objects_RevRuleLatestOnly_lp
            End Get
            Set(value As Boolean)
                Objects_RevRuleLatestOnly_lp = value
            End Set
        End Property

        <System.ComponentModel.DisplayName("1.2: 'select 'NON-latest' only'")>
        <System.ComponentModel.Description("Defines to select only 'NON-latest' Object's (Rev.Rule.Rank.from=-1)")>
        <System.ComponentModel.Category(Category01_RevRule)>
        Public Property Objects_RevRuleNonLatestOnly As Boolean
            Get
                ' Mirror of the latest-only getter. Reading this one first while both flags are
                ' True keeps NonLatestOnly in force and sets LatestOnly to False.
                If Objects_RevRuleNonLatestOnly_lp = True Then
                    Objects_RevRuleLatestOnly = False
                    Objects_RevRuleRank1From = Nothing
                    Objects_RevRuleRank2To = Nothing
                    Objects_RevRuleUseRankInOrderBy = False
                End If
                Return Objects_RevRuleNonLatestOnly_lp
            End Get
            Set(value As Boolean)
                Objects_RevRuleNonLatestOnly_lp = value
            End Set
        End Property

        ''' <summary>
        ''' Backing fields of the two exclusive flags. They change only through their setters,
        ''' including the setter calls made inside each other's getter.
        ''' </summary>
        Private Objects_RevRuleLatestOnly_lp, Objects_RevRuleNonLatestOnly_lp As Boolean
        '[#New: 14.07.2016]
        <System.ComponentModel.DisplayName("1.3: 'from rank'")>
        <System.ComponentModel.Description("Defines Object selection via Rev.Rule 'from rank'  Values: 0,-1,-2..-n
'' = not used
 0 = select Object from Rank  0
-1 = select Object from Rank -1
-n = select Object from Rank -n")>
        <System.ComponentModel.Category(Category01_RevRule)>
        Public Property Objects_RevRuleRank1From As Integer?

        <System.ComponentModel.DisplayName("1.4: 'to rank'")>
        <System.ComponentModel.Description("Defines Object selection via Rev.Rule 'to rank'  Values: -n..-2,-1,0
'' = not used
 0 = select Object to Rank 0 = lates revison
-1 = select Object to Rank 0,-1
-n = select Object to Rank 0..-n")>
        <System.ComponentModel.Category(Category01_RevRule)>
        Public Property Objects_RevRuleRank2To As Integer?
        '[#New: 25.07.2016]

        <System.ComponentModel.Description("Defines if Rev.Rule Rank is used in selection order to get next JobPacket Object's")>
        <System.ComponentModel.Category(Category01_RevRule)>
        <System.ComponentModel.DisplayName("1.5: 'Use Rank In OrderBy'")>
        Public Property Objects_RevRuleUseRankInOrderBy As Boolean

        Private Const Category02_Sites As String = "2 Sites"
        <System.ComponentModel.Category(Category02_Sites)>
        <System.ComponentModel.DisplayName("2.1 Add 'Site Definition' of JobComuters default SiteDef")>
        <System.ComponentModel.Description("defines if JobComuters default SiteDef to be added to the JobToProcess.xml file
Default Value = true
#New: 3.1283;16.11.2016;M.Sample // #LUp: 3.1487;26.11.2018;M.Sample Default value set to true")>
        <Tools.OrderedPropertyGrid.PropertyOrder(1)>
        Public Property JobAddSiteDefOfJobComputerSiteId As Boolean ''[Json:AddSiteDefOfJobComputerSiteId][#New: 16.11.2016]
        ''' <summary>
        ''' DefaultValuesSet gives this an empty array rather than Nothing, so it can be enumerated
        ''' right after construction without a null check.
        ''' </summary>
        <System.ComponentModel.Category(Category02_Sites)>
        <System.ComponentModel.DisplayName("2.2 Add 'Site Definition' of listed SiteId's to Job")>
        <System.ComponentModel.Description("defines which site definition should be added to the JobToProcess.xml file, if empty no site definition will be added")>
        <Tools.OrderedPropertyGrid.PropertyOrder(2)>
        Public Property JobAddSiteDefOfSiteId As String()   ''[Json:AddSiteDefOfSiteId][#New: 16.11.2016]

        Private Const Category03_JobManagment As String = "3 Job Managment Extendet"
        <System.ComponentModel.Category(Category03_JobManagment)>
        <System.ComponentModel.DisplayName("3.1: New Job Process DataHandel")>
        <System.ComponentModel.Description("Define how to handel JobProcess Data during 'JobCreation'
if a new Job is created [Default:AddEdit2JobNew] [#New:16.11.2015/M.Sample] 
- AddEdit0No:
  used if no 'process results' need to be add or updated 
  the fastest way because no 'Process-Data' will be add to the database (Perf:Higest)
- AddEdit2JobNew:
  used if only 'process results' need to be add or updated
  the default way for creating new Jobs (Perf:Normal)
- AddEdit3All
  used if all 'process results' need to be add or updated (Perf:Low) 
")>
        Public Property JobNewProcessDataHandelMethode As JobControlRule_cls.JobProcessDataHandelMethode_Enum '//2 = Add/Edit 2 JobNew 3 = All 

        <Tools.OrderedPropertyGrid.PropertyOrder(2)>
        <System.ComponentModel.DisplayName("3.2: Update JobData before or after the Job")>
        <System.ComponentModel.Description("Defines if ObjectData that are contained
in the Job is to Update [Default:NO][#New:12.06.2016/M.Sample]")>
        <System.ComponentModel.Category(Category03_JobManagment)>
        Public Property JobObjectDataUpdateRule As JobControlRule_cls.JobObjectDataUpdateMethodes_Enum

        <Tools.OrderedPropertyGrid.PropertyOrder(3)>
        <System.ComponentModel.DisplayName("3.3: extension for JC.Script(cmd).ParamExt")>
        <System.ComponentModel.Description("Values will be appended to Job JC.Script(cmd).ParamExt.
#Doc: See also Scripts/param -> colume JC.Script(cmd).ParamEx")>
        <System.ComponentModel.Category(Category03_JobManagment)>
        Public Property JobScriptParametersExtended As String()  ''[Json:JobScriptParametersExtended][#New: 02.05.2018]

        Private Const Category04_JobObjectSelectionRules As String = "4 Job Object Selection Rules"

#Region " JobObjectSelectUseOrderInOrderBy "
        <System.ComponentModel.DisplayName("4.0: defines if 'Use Object's order for new Jobs' is activ")>
        <System.ComponentModel.Description("Defines if option 4.1 Use .. 4.4 Use .. is activ
If Value is set to False then all settings 4.1 Use .. 4.4 Use .. is inactiv 
[DefaultValue=True ('Use Object's order for new Jobs' is activ)][#New: 3.1491;14.01.2020;M.Sample]")>
        <System.ComponentModel.Category(Category04_JobObjectSelectionRules)>
        <Tools.OrderedPropertyGrid.PropertyOrder(0)>
        Public Property JobObjectSelectUseOrderInOrderBy As Boolean
#End Region

#Region " JobObjectSelectUse_ OrderBy "
        <System.ComponentModel.DisplayName("4.1: Use Assembly structur order")>
        <System.ComponentModel.Description("Defines if 'Object Assembly structure' is used in selection order to get next JobPacket Object's
In the case that the assemblies structur are not needed in the job processing sequence, this option can be switched off. 
This can accelerate the creation of jobs. 
[DefaultValue=True ('Assembly structur' order is USED)][#New: 3.1491;14.01.2020;M.Sample]")>
        <System.ComponentModel.Category(Category04_JobObjectSelectionRules)>
        <Tools.OrderedPropertyGrid.PropertyOrder(1)>
        Public Property JobObjectSelectUseAssembyStructureInOrderBy As Boolean
            Get
                ' While the master switch is False this returns False whatever was stored. The
                ' stored value is kept: with stored True, turning the master off gives False, and
                ' turning it on again gives True.
                If JobObjectSelectUseOrderInOrderBy = False Then
                    Return JobObjectSelectUseOrderInOrderBy
                Else
                    Return JobObjectSelectUseAssembyStructureInOrderBy_lp
                End If

            End Get
            Set(value As Boolean)
                JobObjectSelectUseAssembyStructureInOrderBy_lp = value
            End Set
        End Property
        ''' <summary>
        ''' Holds the last value written even while the master switch hides it.
        ''' </summary>
        Private JobObjectSelectUseAssembyStructureInOrderBy_lp As Boolean

        <System.ComponentModel.DisplayName("4.2: Use 'Single - Assembly part' order")>
        <System.ComponentModel.Description("Defines if Object ''Single - Assembly part'e' is used in selection order to get next JobPacket Object's
In the case that 'Single - Assembly part' are not needed in the job processing sequence, this option can be switched off. 
This can accelerate the creation of jobs. 
[DefaultValue=True 'Single - Assembly part' order is USED)][#New: 3.1491;14.01.2020;M.Sample]")>
        <System.ComponentModel.Category(Category04_JobObjectSelectionRules)>
        <Tools.OrderedPropertyGrid.PropertyOrder(2)>
        Public Property JobObjectSelectUseObjectUgMasterTypeInOrderBy As Boolean
            Get
                ' Same master-switch gate as 4.1: False while ordering is off, the stored flag
                ' otherwise.
                If JobObjectSelectUseOrderInOrderBy = False Then
                    Return JobObjectSelectUseOrderInOrderBy
                Else
                    Return JobObjectSelectUseObjectUgMasterTypeInOrderBy_lp
                End If
            End Get
            Set(value As Boolean)
                JobObjectSelectUseObjectUgMasterTypeInOrderBy_lp = value
            End Set
        End Property
        Private JobObjectSelectUseObjectUgMasterTypeInOrderBy_lp As Boolean   ''[Json:KeysOfGroupObj][#New: 3.1491;14.01.2020]

        <System.ComponentModel.DisplayName("4.3: Use LastModDate, Ir.Name order")>
        <System.ComponentModel.Description("Defines if Object 'LastModDate / Ir.Name' is used in selection order to get next JobPacket Object's
In the case that 'LastMod Date Ir.Name' are not needed in the job processing sequence, this option can be switched off. 
This can accelerate the creation of jobs. 
[DefaultValue=True ('LastModDate Ir.Name' order is USED)][#New: 3.1491;14.01.2020;M.Sample]")>
        <System.ComponentModel.Category(Category04_JobObjectSelectionRules)>
        <Tools.OrderedPropertyGrid.PropertyOrder(3)>
        Public Property JobObjectSelectUseDateNameInOrderBy As Boolean
            Get
                ' Same gate: the stored flag is returned only while
                ' JobObjectSelectUseOrderInOrderBy is True.
                If JobObjectSelectUseOrderInOrderBy = False Then
                    Return JobObjectSelectUseOrderInOrderBy
                Else
                    Return JobObjectSelectUseDateNameInOrderBy_lp
                End If
            End Get
            Set(value As Boolean)
                JobObjectSelectUseDateNameInOrderBy_lp = value
            End Set
        End Property
        Private JobObjectSelectUseDateNameInOrderBy_lp As Boolean ''[Json:KeysOfGroupObj][#New: 3.1491;14.01.2020]
        <System.ComponentModel.DisplayName("4.4: Use Dataset Type order")>
        <System.ComponentModel.Description("Defines if Object 'Dataset Type' is used in selection order to get next JobPacket Object's
In the case that 'Dataset Type' are not needed in the job processing sequence, this option can be switched off. 
This can accelerate the creation of jobs. 
[DefaultValue=True 'Dataset Type' order. is USED)][#New: 3.1491;14.01.2020;M.Sample]")>
        <System.ComponentModel.Category(Category04_JobObjectSelectionRules)>
        <Tools.OrderedPropertyGrid.PropertyOrder(4)>
        Public Property JobObjectSelectUseDataSetTypeInOrderBy As Boolean ''[Json:JobObjectSelectUseDataSetTypeInOrderBy][#New: 3.1491;14.01.2020]
            Get
                ' Same gate again, so turning the master switch off hides all four order-by flags
                ' at once.
                If JobObjectSelectUseOrderInOrderBy = False Then
                    Return JobObjectSelectUseOrderInOrderBy
                Else
                    Return JobObjectSelectUseDataSetTypeInOrderBy_lp
                End If
            End Get
            Set(value As Boolean)
                JobObjectSelectUseDataSetTypeInOrderBy_lp = value
            End Set
        End Property
        Private JobObjectSelectUseDataSetTypeInOrderBy_lp As Boolean
#End Region

        ''' <summary>
        ''' Every new instance, including the one created by the rule's reset, starts from the same
        ''' defaults.
        ''' </summary>
        Public Sub New()
            DefaultValuesSet()
        End Sub

        ''' <summary>
        ''' All assignments go through setters that only store values, so none of the getter-side
        ''' clearing or master-switch gating runs here, and the order of these lines does not change
        ''' the result.
        ''' </summary>
        Private Sub DefaultValuesSet()
            Objects_RevRuleLatestOnly = False
            Objects_RevRuleNonLatestOnly = False
            Objects_RevRuleRank1From = Nothing
            Objects_RevRuleRank2To = Nothing
            Objects_RevRuleUseRankInOrderBy = False
            JobNewProcessDataHandelMethode = JobControlRule_cls.JobProcessDataHandelMethode_Enum.AddEdit2JobNew
            JobObjectDataUpdateRule = JobObjectDataUpdateMethodes_Enum.NO
            JobAddSiteDefOfJobComputerSiteId = True
            ' Array.Resize on a Nothing array creates a new zero-length array, so both string
            ' arrays end up empty instead of Nothing.
            Array.Resize(JobAddSiteDefOfSiteId, 0)
            Array.Resize(JobScriptParametersExtended, 0)

            ' With the master switch on and the four order-by flags True, every 4.x getter reports
            ' True by default.
            JobObjectSelectUseOrderInOrderBy = True
            JobObjectSelectUseAssembyStructureInOrderBy = True
            JobObjectSelectUseDateNameInOrderBy = True
            JobObjectSelectUseDataSetTypeInOrderBy = True
            JobObjectSelectUseObjectUgMasterTypeInOrderBy = True

        End Sub


    End Class

End Class
