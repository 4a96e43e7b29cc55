' Presents a shared collection of process groups as named, read-only properties for an ordered
' property grid, and builds import status masks from those groups. Option Compare Text makes every
' string = in this file ignore letter case, so each property finds its group by comparing the
' group's ProcStateCol with a fixed name such as "ProcStateCol01" or "procstatecol01". The groups
' are tied to a property only through that column name. ProcessGroupSwap therefore renames
' columns, after which the named properties and both mask strings resolve to different group
' objects. The collection comes in through the constructor or the ProcessGroups setter, and every
' lookup reads it anew.
Option Compare Text

Imports VALSALOR.LogLib
Imports System.ComponentModel 'fuer Category-Attribute
Imports VALSALOR.Tools.OrderedPropertyGrid 'fuer Class PropertyOrderAttribute(5)
Imports System.Text
Imports VALSALOR.PlmJobManager.JobServer.ProcessState 'fuer ProcStateCol


Namespace ProcessGroupConfig
Public Class ProcessGroupSettings

    'Konstanten und Daten für vereinfachten Zugriff aus Programm-----------------------
    Public Const GridCategory01to20 As String = "01 - ProcessGroup settings 01-20"
    Public Const GridCategoryRfMc As String = "02 - ProcessGroup settings extendet. Mc+Rf"
    Public Const GridCategoryImportSettings As String = "03 - Import settings"


    Public Const ProcessGroupGuiShortName As String = "P."
    ''' <summary>
    ''' Matches the count of numbered group properties, ProcessGroup01 through ProcessGroup20. The
    ''' Mc and Rf groups are not included in this number.
    ''' </summary>
    Public Shared ReadOnly Property ProcessGroupMaxN As Integer
        Get
            Return 20
        End Get
    End Property
    ''' <summary>
    ''' Backing store for ProcessGroups. Every lookup in this class goes through that property, so
    ''' assigning a new collection moves all named properties and both masks onto the new groups at
    ''' once.
    ''' </summary>
    Private ProcessGroups_lp As ProcessGroups

    '--------------------------------------------------------------------------------
    '------------- CTor -------------------------------------------------------------
    Public Sub New(ByVal ProcessGroups As ProcessGroups)
        ' Keeps the given collection rather than building one. The class holds no groups of its
        ' own, so every property depends on this collection holding groups with the expected
        ' column names.
        ProcessGroups_lp = ProcessGroups
    End Sub

    '------------- Import Settings --------------------------------------------------
    <Category(GridCategoryImportSettings),
    Description("Object 'Process Status Mask' for new objects")>
    Public ReadOnly Property ImportObjectNewProcStateMask As String
        Get
            ' Builds one string from the groups' new-object masks in a fixed order: groups 01 to
            ' 20 first, then Mc, then Rf. That makes 22 pieces. Each piece is placed by the column
            ' name its group holds now, not by its position in the collection. Each line
            ' dereferences the looked-up group, so all 22 names must be present in the collection
            ' for the getter to finish.
            Dim StrBuilder As New StringBuilder
            StrBuilder.Append(Me.ProcessGroup01.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup02.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup03.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup04.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup05.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup06.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup07.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup08.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup09.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup10.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup11.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup12.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup13.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup14.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup15.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup16.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup17.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup18.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup19.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup20.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroupMc.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroupRf.StatusConfig.JobServerObjectImportNewStatusSetToMask)
            ' The result is recomputed from the current groups on every read, so it follows any
            ' later edit or swap. Nothing about it is cached.
            Return StrBuilder.ToString
        End Get
    End Property

    <Category(GridCategoryImportSettings),
    Description("Object 'Process Status Mask' for existing objects")>
    Public ReadOnly Property ImportObjectUpdProcStateMask As String
        Get
            ' Same order and the same 22-name precondition as ImportObjectNewProcStateMask, but it
            ' reads each group's update mask. Both strings stay aligned piece by piece with each
            ' other.
            Dim StrBuilder As New StringBuilder
            StrBuilder.Append(Me.ProcessGroup01.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup02.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup03.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup04.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup05.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup06.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup07.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup08.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup09.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup10.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup11.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup12.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup13.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup14.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup15.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup16.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup17.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup18.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup19.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroup20.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroupMc.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            StrBuilder.Append(Me.ProcessGroupRf.StatusConfig.JobServerObjectImportUpdStatusSetToMask)
            Return StrBuilder.ToString
        End Get
    End Property


    '--------------------------------------------------------------------------------
    Public Sub StatusConfig_ResetToDefaultValues()
        ' Walks the whole collection rather than the 22 named properties. Any extra group in the
        ' collection is reset as well, and the named lookups are not involved.
        For Each ProcGroup As ProcessGroupConfig.ProcessGroup In Me.ProcessGroups
            ProcGroup.StatusConfig.ResetToDefaultValues()
        Next
    End Sub

    ''' <summary>
    ''' Matching ignores letter case because of Option Compare Text. The callers in this class treat
    ''' a Nothing result as "no such group", for example in ProcessGroupSwap.
    ''' </summary>
    Public Function ProcessGroup_FindByProcStateCol(ByVal ProcStateCol As String) As ProcessGroupConfig.ProcessGroup
        Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = ProcStateCol)
    End Function

    Public Function ProcessGroup_FindByProcStateCol(ByVal ProcStateCol As ProcessState.ProcStateCol) As ProcessGroupConfig.ProcessGroup
        ' Reduces the column object to its Name and compares by that string alone, so two column
        ' objects with the same name find the same group.
        Return Me.ProcessGroup_FindByProcStateCol(ProcStateCol.Name)
    End Function

    ''' <summary>
    ''' Exchanges the column names of two groups, so that a property such as ProcessGroup01 then
    ''' returns the other group object. Returns False, with nothing changed, when either name finds
    ''' no group or a found group holds no column name. Otherwise it returns True.
    ''' </summary>
    Public Function ProcessGroupSwap(ByVal ProcStateCol1_p As String, ByVal ProcStateCol2_p As String) As Boolean
        Dim result As Boolean = False

        ' The temporary name is derived from the first name. For "ProcStateCol01" it is
        ' "ProcStateCol01tmp". It parks the first group under a third name while the second group
        ' takes over the first name.
        Dim tmp As String = ProcStateCol1_p & "tmp"
        ' Both groups must exist before any name changes, so a failed call never leaves one group
        ' renamed.
        If ProcessGroup_FindByProcStateCol(ProcStateCol1_p) Is Nothing OrElse
           ProcessGroup_FindByProcStateCol(ProcStateCol2_p) Is Nothing Then
            Return result
        End If
        ' A group found by name alone could still have a column that is Nothing. This check keeps
        ' such a group out of the swap, so both names taken over are real ones.
        If ProcessGroup_FindByProcStateCol(ProcStateCol1_p).ProcStateCol Is Nothing Or _
           ProcessGroup_FindByProcStateCol(ProcStateCol2_p).ProcStateCol Is Nothing Then
            Return result
        End If
        ' The same column twice, also in other letter case, is one group, which keeps its column.
        If ProcessGroup_FindByProcStateCol(ProcStateCol1_p) Is ProcessGroup_FindByProcStateCol(ProcStateCol2_p) Then
            Return True
        End If


        ' The renaming order keeps the names unique between steps. Worked example with 01 and 05:
        ' group A becomes "ProcStateCol01tmp", then group B becomes "ProcStateCol01", then the
        ' group found by the temp name, A, becomes "ProcStateCol05". If B were renamed first, two
        ' groups would share "ProcStateCol01", and the next lookup could pick either one.
        ProcessGroup_FindByProcStateCol(ProcStateCol1_p).ProcStateCol = tmp
        ' The name is written exactly as the caller passed it. A lowercase argument therefore
        ' stores a lowercase column name, which the case-insensitive lookups still match.
        ProcessGroup_FindByProcStateCol(ProcStateCol2_p).ProcStateCol = ProcStateCol1_p
        ' Each step looks the group up again by its current name instead of keeping a reference.
        ' That is why the temporary name has to be found here.
        ProcessGroup_FindByProcStateCol(tmp).ProcStateCol = ProcStateCol2_p
        result = True

        Return result
    End Function

    '--------------------------------------------------------------------------------
    '------------- ProcessGroup 01 .. 20 --------------------------------------------
    '--------------------------------------------------------------------------------
    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 01"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(1)>
    Public ReadOnly Property ProcessGroup01 As ProcessGroupConfig.ProcessGroup
        Get
            ' The group is chosen by its column name, not by its index. After a swap, this
            ' property shows whichever group now holds "ProcStateCol01". It returns Nothing if no
            ' group holds that name.
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol01")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 02"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(2)>
    Public ReadOnly Property ProcessGroup02 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol02")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 03"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(3)>
    Public ReadOnly Property ProcessGroup03 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol03")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 04"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(4)>
    Public ReadOnly Property ProcessGroup04 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol04")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 05"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(5)>
    Public ReadOnly Property ProcessGroup05 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol05")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 06"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(6)>
    Public ReadOnly Property ProcessGroup06 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol06")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 07"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(7)>
    Public ReadOnly Property ProcessGroup07 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol07")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 08"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(8)>
    Public ReadOnly Property ProcessGroup08 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol08")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 09"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(9)>
    Public ReadOnly Property ProcessGroup09 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol09")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 10"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(10)>
    Public ReadOnly Property ProcessGroup10 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol10")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 11"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(11)>
    Public ReadOnly Property ProcessGroup11 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol11")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 12"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(12)>
    Public ReadOnly Property ProcessGroup12 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol12")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 13"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(13)>
    Public ReadOnly Property ProcessGroup13 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol13")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 14"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(14)>
    Public ReadOnly Property ProcessGroup14 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol14")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 15"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(15)>
    Public ReadOnly Property ProcessGroup15 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol15")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 16"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(16)>
    Public ReadOnly Property ProcessGroup16 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol16")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 17"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(17)>
    Public ReadOnly Property ProcessGroup17 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol17")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 18"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(18)>
    Public ReadOnly Property ProcessGroup18 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol18")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 19"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(19)>
    Public ReadOnly Property ProcessGroup19 As ProcessGroupConfig.ProcessGroup
        Get
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol19")
        End Get
    End Property

    <Category(GridCategory01to20),
    Description("Settings for ProcessGroup 20"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(20)>
    Public ReadOnly Property ProcessGroup20 As ProcessGroupConfig.ProcessGroup
        Get
            ' Last of the numbered groups. It matches ProcessGroupMaxN, and PropertyOrder 20 puts
            ' it at the end of its category.
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateCol20")
        End Get
    End Property

    '--------------------------------------------------------------------------------
    '------------- ProcessGroups Mc ... ---------------------------------------------
    '--------------------------------------------------------------------------------
    <Category(GridCategoryRfMc),
    Description("Settings for ProcessGroup Mc [#New: 3.1232;02.03.2016;A.Smith]"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(1)>
    Public ReadOnly Property ProcessGroupMc As ProcessGroupConfig.ProcessGroup
        Get
            ' PropertyOrder restarts at 1 here because Mc and Rf sit in their own grid category.
            ' The lookup works the same way as for the numbered groups, by the name
            ' "ProcStateColMc".
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateColMc")
        End Get
    End Property

    <Category(GridCategoryRfMc),
    Description("Settings for ProcessGroup Rf"),
    TypeConverter(GetType(ProcessGroupConverter)),
    PropertyOrder(2)>
    Public ReadOnly Property ProcessGroupRf As ProcessGroupConfig.ProcessGroup
        Get
            ' The Rf group supplies the last piece of both import mask strings, after Mc.
            Return Me.ProcessGroups.Find(Function(pg) pg.ProcStateCol = "ProcStateColRf")
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid, so the groups appear only through the named properties. Code can still
    ''' read or replace the collection.
    ''' </summary>
    <Browsable(False)>
    Public Property ProcessGroups As ProcessGroups
        Get
            Return Me.ProcessGroups_lp
        End Get
        Set(value As ProcessGroups)
            ' Replacing the collection does not check its contents. The named properties and masks
            ' simply resolve against the new groups on their next read.
            Me.ProcessGroups_lp = value
        End Set
    End Property

End Class 'Class ProcessGroupSettings

End Namespace 'namespace VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig
