Imports System.IO
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.PlmJobManager.JobServer.ObjectFiltering
Imports VALSALOR.Tools
Imports Xunit

Public Class ObjectFilterTests

    ''' <summary>
    ''' Job 2: a filter is set up as the object list does it, cloned, stored as a preset and as a
    ''' recent filter, and offered again by the stored-filter collection with its overview text.
    ''' </summary>
    <Fact>
    Public Sub ObjectFilter_IsClonedStored_AndOfferedFromPresetsAndRecent()
        ' A new filter starts with SelectTopN 100, owning site "*" and an empty ToString, so
        ' fields left untouched add nothing to the overview text further down.
        Dim filter As New ObjectFilterConditions
        Dim changed As New List(Of String)
        ' Each raised property name is recorded, so the assert below can check both the order of
        ' the events and that a repeated value raises nothing.
        AddHandler filter.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        Assert.Equal(100, filter.SelectTopN)
        Assert.Equal("*", filter.Sites_OwningSite)
        Assert.Equal("", filter.ToString())

        filter.ProcessState = "P.3"
        ' The same value again: ProcessState appears only once among the recorded names.
        filter.ProcessState = "P.3"
        ' The lines are separated by LF alone; the getter hands them back joined by CRLF.
        filter.ObjectSelection = "4711" & vbLf & "4712"
        filter.ProcessResults_LastResultOnly = False
        filter.UgMasterType = UgMasterType.AssemblyParts
        ' Rank from is set to -3 and rank to 0; read back they come out swapped, from 0 and to -3,
        ' matching the ranges 0..-n and -n..0 in the overview.
        filter.ObjectData_RevRuleRank1From = -3
        filter.ObjectData_RevRuleRank2To = 0
        filter.ObjectDs_Ver = New ObjectFilterConditions.RangeFromTo_cls With {.Range1From = 2}
        filter.ObjectGroupIds = New List(Of Guid) From {Guid.NewGuid()}
        Assert.Equal({"ProcessState", "ObjectSelection", "ProcessResults_LastResultOnly", "UgMasterType",
                      "ObjectData_RevRuleRank1From", "ObjectData_RevRuleRank2To", "ObjectDs_Ver", "ObjectGroupIds"}, changed)
        Assert.Equal("4711" & vbCrLf & "4712", filter.ObjectSelection)
        Assert.Equal(-3, filter.ObjectData_RevRuleRank2To)
        Assert.Equal(0, filter.ObjectData_RevRuleRank1From)
        ' A fresh filter set the same way and cloned without reading its ranks first shows the
        ' same swap, so the clone carries the swapped values.
        Dim unread = New ObjectFilterConditions With {.ObjectData_RevRuleRank1From = -3, .ObjectData_RevRuleRank2To = 0}.GetClone()
        Assert.Equal(New Integer?() {0, -3}, {unread.ObjectData_RevRuleRank1From, unread.ObjectData_RevRuleRank2To})

        ' The clone is deep: after the original's range object is set to 9 and its group list is
        ' cleared, the clone still has 2 and one group.
        Dim clone = filter.GetClone()
        filter.ObjectDs_Ver.Range1From = 9
        filter.ObjectGroupIds.Clear()
        Assert.Equal(2, clone.ObjectDs_Ver.Range1From)
        Assert.Single(clone.ObjectGroupIds)
        Assert.Equal(100, clone.SelectTopN)
        ' Only fields that are set show up, in a fixed order: the two selection lines joined by
        ' ";", the ranks after the swap, and the version range as R1from 2 set and R2to empty and
        ' unset.
        Dim overview = "PS:P.3;O.Sel:4711;4712;UgMasterType:AssemblyParts;P.LastRes:False;" &
                       "O.RevRule.Rank from:0..-n:0;O.RevRule.Rank to:-n..0:-3;O.Ds.Ver:R1from:2:True // R2to::False"
        Assert.Equal(overview, New ObjectFilterStore With {.ObjectFilterConditions = clone}.Overview)

        ' The presets are written b before a, so the sorting shows in the result; recent holds a
        ' broken file, an empty file, one valid filter and a .txt outside the *.xml pattern.
        Dim presets = NewTempDir(), recent = NewTempDir()
        File.WriteAllText(Path.Combine(presets, "b_Assemblies.xml"), JF_Tools.ObjectToXml(New ObjectFilterStore With {.ObjectFilterConditions = clone}))
        File.WriteAllText(Path.Combine(presets, "a_Empty.xml"), JF_Tools.ObjectToXml(New ObjectFilterStore With {.ObjectFilterConditions = New ObjectFilterConditions}))
        File.WriteAllText(Path.Combine(recent, "01.xml"), "<ObjectFilterStore><broken")
        File.WriteAllText(Path.Combine(recent, "02.xml"), "")
        File.WriteAllText(Path.Combine(recent, "03.xml"), JF_Tools.ObjectToXml(New ObjectFilterStore With {.ObjectFilterConditions = clone}))
        File.WriteAllText(Path.Combine(recent, "03.txt"), "not a filter")

        ' Presets come first, by file name without extension, then Nothing as a divider, then the
        ' recent filters. The broken and empty files are skipped, and the valid one is numbered 00
        ' although its file is 03.
        Dim stores = New StoredObjectFilterCollection(presets, "*.xml", recent, "*.xml").FilterCollection
        Assert.Equal({"a_Empty", "b_Assemblies", Nothing, "Recent 00: " & overview}, stores.Select(Function(s) s?.ToString()))
        ' The swapped ranks and the CRLF selection survive the XML round trip.
        Assert.Equal(-3, stores(1).ObjectFilterConditions.ObjectData_RevRuleRank2To)
        Assert.Equal("4711" & vbCrLf & "4712", stores(3).ObjectFilterConditions.ObjectSelection)
    End Sub

End Class
