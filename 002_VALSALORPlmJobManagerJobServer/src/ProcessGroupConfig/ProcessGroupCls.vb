' Holds the per-process-group configuration edited in a PropertyGrid. ProcessGroup holds the
' group's name, active flag, settings group, process states, result columns, status setup,
' JobPlaner settings, parameter panel setup and user access rules, and raises events when some of
' its scalar values change. JobPlanerSettings carries SQL-WHERE filter strings whose getters
' expand short codes. The two converters turn settings and groups into one-line summaries for the
' grid. UserAccessMsg only has content after UserAccessOk has been read, because that getter is
' what fills it.
Imports System.ComponentModel
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.Text
Imports VALSALOR.PlmJobManager.JobServer.ProcessState
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroups.ProcessGroupManager

Namespace ProcessGroupConfig

''' <summary>
''' Grid-editable JobPlaner options for one process group, ordered in the grid by
''' PropertyOrderAttribute.
''' </summary>
Public Class JobPlanerSettings
    Inherits PropertySorter

    ''' <summary>
    ''' Starts as Nothing, so ObjectFilter returns Nothing until something is assigned.
    ''' </summary>
    Private ObjectFilter_lp As String
    Private AutoSelectObjects_lp As String
    Private AutoStartDateTimeSetNow_lp As Boolean = False

    <Description("Defines an (SQL-WHERE) filter for restricting the JobPlaner objectlist to a filtered subset" & vbNewLine &
                 "Enter '.'  to use the filter:[ObjectType='UGMASTER']")>
    <PropertyOrderAttribute(10)>
    Public Property ObjectFilter() As String
        Get
            ' The getter overwrites the field itself, so once "." has been read the expansion is
            ' stored and the short code is gone for every later read, including serialization.
            If ObjectFilter_lp = "." Then
                ObjectFilter_lp = "ObjectType='UGMASTER'"
            End If
            Return ObjectFilter_lp
        End Get
        Set(ByVal value As String)
            ' An unchanged value is ignored; unlike ProcessGroup's setters, no event is raised
            ' either way.
            If Not String.Equals(ObjectFilter_lp, value) Then
                ObjectFilter_lp = value
            End If
        End Set
    End Property

    <Description("Defines an (SQL-WHERE) filter for autoselcting objects for the current ProcessGroup" & vbNewLine &
             "Enter '.'  to use the filter:[ObjectType='UGMASTER'] // Enter '..' to use autoselect all objects as selectet by the ObjectFilter:[=ObjectFilter]")>
    <PropertyOrderAttribute(11)>
    Public Property AutoSelectObjects() As String
        Get
            ' "." is tested before "..", and the two never interfere because ".." is not equal to
            ' ".". Both expansions are written back into the field.
            If AutoSelectObjects_lp = "." Then
                AutoSelectObjects_lp = "ObjectType='UGMASTER'"
            End If
            If AutoSelectObjects_lp = ".." Then
                ' "=ObjectFilter" is stored as literal text and not replaced with the ObjectFilter
                ' value; any caller that needs the real filter has to recognise this marker.
                AutoSelectObjects_lp = "=ObjectFilter"
            End If
            Return AutoSelectObjects_lp
        End Get
        Set(ByVal value As String)
            If Not String.Equals(AutoSelectObjects_lp, value) Then
                AutoSelectObjects_lp = value
            End If
        End Set
    End Property

    <Description("Defines if his ProcessGroup will set automaticly now DateTime Option in JobPlaner-Task" & vbNewLine &
                 "Default=false")>
    <PropertyOrderAttribute(12)>
    Public Property StartDateTimeSetNow() As Boolean
        Get
            Return AutoStartDateTimeSetNow_lp
        End Get
        Set(value As Boolean)
            AutoStartDateTimeSetNow_lp = value
        End Set
    End Property

End Class
''' <summary>
''' Supplies the summary text the grid shows for ProcessGroup.JobPlanerSettings.
''' </summary>
Public Class JobPlanerSettingsConverter
    Inherits PropertySorter

    ''' <summary>
    ''' Adds StatusConfig as a reported destination type and defers every other type to the base
    ''' class.
    ''' </summary>
    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        If (destinationType Is GetType(StatusConfig)) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    ''' <summary>
    ''' For example ObjectFilter ".", AutoSelectObjects ".." and StartDateTimeSetNow False give
    ''' "Obj.Filter:[ObjectType='UGMASTER'] - AutoSel:Obj.:[=ObjectFilter] - AutoStart Now:[False] -
    ''' ", trailing separator included. Reading the properties here also writes the expanded filters
    ''' into the settings object.
    ''' </summary>
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        If (destinationType Is GetType(System.String) AndAlso TypeOf value Is JobPlanerSettings) Then

            Dim JobPlanerSettingsO = CType(value, JobPlanerSettings)
            Dim SB As New StringBuilder

            SB.Append("Obj.Filter:[" & JobPlanerSettingsO.ObjectFilter & "] - ")
            SB.Append("AutoSel:Obj.:[" & JobPlanerSettingsO.AutoSelectObjects & "] - ")

            SB.Append("AutoStart Now:[" & JobPlanerSettingsO.StartDateTimeSetNow.ToString & "] - ")

            Return SB.ToString
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function
End Class

''' <summary>
''' Marked Serializable, so every field below, including the nested settings objects, takes part in
''' binary serialization.
''' </summary>
<Serializable>
Public Class ProcessGroup
    ''' <summary>
    ''' Raised only by the Name setter, before DataChanged.
    ''' </summary>
    Public Event ProcessGroupNameChanged(OnThisProcessGroup As ProcessGroup)
    ''' <summary>
    ''' Raised by the Active setter and also by the SavedSettingsGroup setter.
    ''' </summary>
    Public Event ActiveStateChanged(OnThisProcessGroup As ProcessGroup)
    ''' <summary>
    ''' Raised with the property name as text by the Name, Description, Active, SavedSettingsGroup
    ''' and AvailableInJobPlaner setters only; assigning ProcStates, ColumnDefinitions,
    ''' StatusConfig, JobPlanerSettings, ParameterConfiguration or UserAccessRules raises nothing.
    ''' </summary>
    Public Event DataChanged(OnThisProcessGroup As ProcessGroup, PropertyName As String, NewValue As Object)


    Private ProcStateCol_lp As String             'Field for Property: ProcStateCol
    Private Name_lp As String                     'Field for Property: Name
    Private Description_lp As String = ""           'Field for Property: Description
    Private Active_lp As Boolean
    Private SavedSettingsGroup_lp As String    'Field for Property: SettingName to saving StringProperties -> Filters, ColumnWidth 
    Private ProcStates_lp As VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates  'Field for Property: ProcStates
    Private _ColumnDefinitions As ColumnDefinitions
    Private StatusConfig_lp As StatusConfig
    Private AvailableInJobPlaner_lp As Boolean
    Private JobPlanerSettings_lp As JobPlanerSettings
    Private ParameterConfiguration_lp As VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract.ParameterPanelConfig
    Private UserAccessRule_lp As List(Of UserAccessRule_cls)
    ''' <summary>
    ''' Written only by the UserAccessOk getter and exposed through UserAccessMsg.
    ''' </summary>
    Private UserAccessMsg_lp As String = ""

    ''' <summary>
    ''' Assigns through the properties, so Name, Active, AvailableInJobPlaner, Description and
    ''' SavedSettingsGroup raise their events whenever the old value differs. ProcStateCol is left
    ''' as it was, and UserAccessRules becomes an empty list, which UserAccessOk treats as
    ''' unrestricted access.
    ''' </summary>
    Public Sub ResetToDefault()
        Name = ""                                        'Field for Property: Name
        Active = False                              'Field for Property: Active
        AvailableInJobPlaner = False
        Description = ""           'Field for Property: Description
        SavedSettingsGroup = "" 'Field for Property: SettingName to saving StringProperties -> Filters, ColumnWidth 

        UserAccessRules = New List(Of UserAccessRule_cls)

        ParameterConfiguration = New VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract.ParameterPanelConfig
        Me.StatusConfig = New StatusConfig 'Field for Property: StatusBehavior
        Me.JobPlanerSettings = New JobPlanerSettings
        ProcStates = New VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates 'Field for Property: ProcStates
        Me.ColumnDefinitions = New ColumnDefinitions 'Field for Property: ColumnDefinitions as new List(Of String)


        ProcStates = New VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates 'Field for Property: ProcStates
    End Sub

    ''' <summary>
    ''' Creates the nested settings objects without raising events, since those setters raise none.
    ''' Name, ProcStateCol and UserAccessRules stay Nothing; UserAccessOk treats the Nothing rule
    ''' list as access granted.
    ''' </summary>
    Public Sub New()
        ParameterConfiguration = New VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract.ParameterPanelConfig
        Me.StatusConfig = New StatusConfig 'Field for Property: StatusBehavior
        Me.JobPlanerSettings = New JobPlanerSettings
        ProcStates = New VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates 'Field for Property: ProcStates
        Me.ColumnDefinitions = New ColumnDefinitions 'Field for Property: ColumnDefinitions as new List(Of String)
    End Sub
    Public Sub New(ByVal ProcStateCol As String)
        ' Chains to the parameterless constructor so that the nested objects exist before the
        ' column name is set.
        Me.New
        Me.ProcStateCol = ProcStateCol

    End Sub

    <Browsable(False)>
    Public Property ProcStateCol() As String
        Get
            Return ProcStateCol_lp 'Modifiy Properies Here
        End Get
        Set(value As String)
            ProcStateCol_lp = value
        End Set
    End Property
    <Browsable(False)>
    Public ReadOnly Property ProcStateColShort As String
        Get
            ' For example "ProcStateCol12" becomes "P.12". ProcStateCol must be set first, because
            ' calling Replace on Nothing throws, and ToString depends on this property.
            Return ProcStateCol.Replace("ProcStateCol", "P.")
        End Get
    End Property

    <DisplayName("Process Group: Name"),
     Description("Defines the Name for the Job Hint: this Text is display at the JobPlaner GUI"),
     PropertyOrderAttribute(10)>
    Public Property Name() As String
        Get
            Return Name_lp 'Modifiy Properies Here
        End Get
        Set(value As String)
            ' The events fire only on a real change, name event first, so handlers can rely on the
            ' group already holding the new value.
            If Not String.Equals(Name_lp, value) Then
                Name_lp = value
                RaiseEvent ProcessGroupNameChanged(Me)
                RaiseEvent DataChanged(Me, "Name", value)
            End If
        End Set
    End Property

    <DisplayName("Process Group: Description"),
     Description("Defines a description what this Job can do"),
     PropertyOrderAttribute(11)>
    Public Property Description() As String
        Get
            Return Description_lp 'Modifiy Properies Here
        End Get
        Set(value As String)
            If Not String.Equals(Description_lp, value) Then
                Description_lp = value
                RaiseEvent DataChanged(Me, "Description", value)
            End If
        End Set
    End Property

    <DisplayName("Process Group: Activ"),
     Description("Defines if this ProcessState Column is aktive"),
     PropertyOrderAttribute(12)>
    Public Property Active() As Boolean
        Get
            Return Active_lp 'Modifiy Properies Here
        End Get
        Set(value As Boolean)
            ' Compares the boxed Booleans, so assigning the current value raises neither event.
            If Not Equals(Active_lp, value) Then
                Active_lp = value
                RaiseEvent ActiveStateChanged(Me)
                RaiseEvent DataChanged(Me, "Active", value)
            End If

        End Set
    End Property


    <DisplayName("Process Group: Settings Group Name for 'Filters' 'Grid Layout'"),
     Description("Defines a name to Group 'Filters' and 'Grid Layout' settings  for diffrent 'Process Groups' that uses/shares the same settings." & vbNewLine &
                 "#Doc: all Process Groups having the same 'Settings Group Name' uses the same settings like 'Filters' 'Grid Layout'"),
     PropertyOrderAttribute(13)>
    Public Property SavedSettingsGroup() As String
        Get
            Return SavedSettingsGroup_lp
        End Get
        Set(value As String)
            If Not String.Equals(SavedSettingsGroup_lp, value) Then
                SavedSettingsGroup_lp = value
                ' ActiveStateChanged also fires here, so its handlers run when only the settings
                ' group name changes.
                RaiseEvent ActiveStateChanged(Me)
                RaiseEvent DataChanged(Me, "SavedSettingsGroup", value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' The grid edits this value through ProcStateDefinitions_Editor_cls in place of the default
    ''' editor.
    ''' </summary>
    <DisplayName("Process Group: Define customized Process States"),
     Description("Defines the customized ProcStates"),
     Editor(GetType(ProcStateDefinitions_Editor_cls), GetType(System.Drawing.Design.UITypeEditor)),
     PropertyOrderAttribute(14)>
    Public Property ProcStates() As VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates
        Get
            Return ProcStates_lp
        End Get
        Set(value As VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates)
            ProcStates_lp = value
        End Set
    End Property


    ''' <summary>
    ''' Edited through ResultColumnDefinitions_Editor_cls.
    ''' </summary>
    <DisplayName("Process Group: Define customized Process Result Columes"),
     Description("Additional columns based on regular expression parsing"),
     Editor(GetType(ResultColumnDefinitions_Editor_cls), GetType(System.Drawing.Design.UITypeEditor)),
     PropertyOrderAttribute(15)>
    Public Property ColumnDefinitions() As ColumnDefinitions
        Get
            Return _ColumnDefinitions
        End Get
        Set(value As ColumnDefinitions)
            _ColumnDefinitions = value
        End Set
    End Property

    ''' <summary>
    ''' StatusConfigConverter provides the collapsed text shown for this value in the grid.
    ''' </summary>
    <DisplayName("Process Group: Status Configuration for Import/JobPlaner"),
     Description("Setup for Process Group Status behavior. On Import/JobPlaner"),
     PropertyOrderAttribute(16),
     TypeConverter(GetType(StatusConfigConverter))>
    Public Property StatusConfig() As StatusConfig
        Get
            Return StatusConfig_lp 'Modifiy Properies Here
        End Get
        Set(value As StatusConfig)
            StatusConfig_lp = value
        End Set
    End Property

    <DisplayName("JobPlaner: Is Avialble in JobPlaner"),
         Description("Defines if this ProcessState Column is available in JobPlaner"),
         PropertyOrderAttribute(30)>
    Public Property AvailableInJobPlaner() As Boolean
        Get
            Return AvailableInJobPlaner_lp 'Modifiy Properies Here
        End Get
        Set(value As Boolean)
            If Not Equals(AvailableInJobPlaner_lp, value) Then
                AvailableInJobPlaner_lp = value
                RaiseEvent DataChanged(Me, "AvailableInJobPlaner", value)
            End If

        End Set
    End Property
    ''' <summary>
    ''' JobPlanerSettingsConverter supplies the one-line summary shown in the grid for this value.
    ''' </summary>
    <DisplayName("JobPlaner: Base Settings"),
             Description("Defines all JobPlaner Base settings for this ProcessGroup"),
             PropertyOrderAttribute(31),
             TypeConverter(GetType(JobPlanerSettingsConverter))>
    Public Property JobPlanerSettings() As JobPlanerSettings
        Get
            Return JobPlanerSettings_lp
        End Get
        Set(value As JobPlanerSettings)
            JobPlanerSettings_lp = value
        End Set
    End Property


    <DisplayName("JobPlaner: Parameter settings"),
         Description("Defines which Type of ParamsPanel will be displayed"),
         PropertyOrderAttribute(32),
         TypeConverter(GetType(VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract.ParameterPanelConfigConverter))>
    Public Property ParameterConfiguration() As VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract.ParameterPanelConfig
        Get
            Return ParameterConfiguration_lp
        End Get
        Set(value As VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract.ParameterPanelConfig)
            ParameterConfiguration_lp = value
        End Set
    End Property

    <DisplayName("JobPlaner: User Access Rules"),
           Description("Defines JobPlaner User AccessRule's"),
           PropertyOrderAttribute(33)>
    Public Property UserAccessRules() As List(Of UserAccessRule_cls)
        Get
            Return UserAccessRule_lp
        End Get
        Set(value As List(Of UserAccessRule_cls))
            UserAccessRule_lp = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the message from the latest UserAccessOk evaluation; before the first evaluation it is
    ''' the empty string it was initialized with.
    ''' </summary>
    <DisplayName("JobPlaner: User Access Rules Message"),
         Description("Returns if User has acces to this ProcessGroup"),
         PropertyOrderAttribute(36)>
    Public ReadOnly Property UserAccessMsg() As String
        Get
            Return UserAccessMsg_lp
        End Get
    End Property

    ''' <summary>
    ''' Rule evaluation runs in two passes. Any active exclude condition whose EvalBoolean is true
    ''' denies access, whatever rule order it sits in. Otherwise the first active include condition
    ''' that evaluates true grants access. If neither pass matches, access is denied. Each outcome
    ''' leaves a reason in UserAccessMsg_lp.
    ''' </summary>
    <DisplayName("JobPlaner: User Access Rules has current user access to this ProcessGroup via JobPlaner"),
     Description("Returns if User has access to this ProcessGroup via JobPlaner"),
     PropertyOrderAttribute(35)>
    Public ReadOnly Property UserAccessOk() As Boolean
        Get

            ' Set first, so the two "no rules" exits below leave this message behind.
            UserAccessMsg_lp = "not in use"
            ' A missing or empty rule list means no restriction, so access is granted.
            If UserAccessRules Is Nothing Then Return True
            If UserAccessRules.Count = 0 Then Return True

            ' The exclude pass runs over all rules before any include is looked at, so an
            ' exclusion always wins over an inclusion. Rules without conditions are skipped.
            For Each UserAccessRule In UserAccessRules
                If UserAccessRule.AccessConditions Is Nothing Then Continue For
                For Each ConditionValue In UserAccessRule.AccessConditions
                    If ConditionValue.IncludeExclude = UserAccessRule_cls.EvalValues_cls.InclExclude_Enum.Exclude Then
                        ' VB's And does not short-circuit, so EvalBoolean is evaluated even for
                        ' inactive conditions.
                        If ConditionValue.Active And ConditionValue.EvalBoolean Then 'Exclude alles, sechs abbruch bedingungen gefunden
                            ' For example rule "R1" with condition "C1" gives "Exclude via:
                            ' AcR:[R1] Cond:[C1 VarName:... /Eval:'...' op '...']" and records
                            ' which condition blocked the user.
                            UserAccessMsg_lp = ConditionValue.IncludeExclude.ToString & " via: AcR:[" & UserAccessRule.Name & "] Cond:[" & ConditionValue.Name & " VarName:" & ConditionValue.VarName & " /Eval:'" & ConditionValue.VarNameHasValue & "' " & ConditionValue.Operater & " '" & ConditionValue.VarValue & "']"
                            Return False
                        End If
                    End If
                Next
            Next
            ' Reached only when no exclusion matched. The first matching include condition, in
            ' rule order and then condition order, decides the result and the message.
            For Each UserAccessRule In UserAccessRules
                If UserAccessRule.AccessConditions Is Nothing Then Continue For
                For Each ConditionValue In UserAccessRule.AccessConditions
                    If ConditionValue.IncludeExclude = UserAccessRule_cls.EvalValues_cls.InclExclude_Enum.Include Then
                        If ConditionValue.Active And ConditionValue.EvalBoolean Then
                            UserAccessMsg_lp = ConditionValue.IncludeExclude.ToString & " via: AcR:[" & UserAccessRule.Name & "] Cond:[" & ConditionValue.Name & " VarName:" & ConditionValue.VarName & " /Eval:'" & ConditionValue.VarNameHasValue & "' " & ConditionValue.Operater & " '" & ConditionValue.VarValue & "']"
                            Return True
                        End If
                    End If
                Next
            Next

            ' Rules exist but none of their conditions matched, so access is denied by default.
            UserAccessMsg_lp = "UserAcces is konfigured but no ACR Returns Result's"
            Return False

        End Get
    End Property

    ''' <summary>
    ''' For example ProcStateCol "ProcStateCol3", Name "Export" and AvailableInJobPlaner True give
    ''' "P.3 [Export](JP)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim SB As New StringBuilder
        SB.Append(ProcStateColShort)
        SB.AppendFormat(" [{0}]", Name)
        If AvailableInJobPlaner Then SB.Append("(JP)")
        Return SB.ToString
    End Function

End Class

''' <summary>
''' Supplies the summary text shown for a ProcessGroup value in a property grid.
''' </summary>
Public Class ProcessGroupConverter
    Inherits PropertySorter

    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        If (destinationType Is GetType(ProcessGroup)) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        ' For example an active group "Export" that is available in the JobPlaner gives "Export
        ' (active, JobPlaner)". IIf returns Object, which is why ToString is applied to its
        ' result.
        If (destinationType Is GetType(System.String) AndAlso TypeOf value Is ProcessGroup) Then

            Dim ProcessGroupO = CType(value, ProcessGroup)
            Dim SB As New StringBuilder
            SB.Append(ProcessGroupO.Name)
            SB.Append(" (")
            SB.Append(IIf(ProcessGroupO.Active, "active", "inactive").ToString)
            If ProcessGroupO.AvailableInJobPlaner Then
                SB.Append(", JobPlaner")
            End If
            SB.Append(")")
            Return SB.ToString
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function
End Class

''' <summary>
''' A plain list of process groups with no members of its own, so ordering and duplicates follow
''' List behaviour.
''' </summary>
Public Class ProcessGroups
    Inherits List(Of ProcessGroup)

End Class

End Namespace
