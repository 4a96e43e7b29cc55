Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

Public Class SitesAndVolumesTests

    ''' <summary>
    ''' Job 6: a site's group, whether this computer may run the multisite check, the volume mapping
    ''' of a site, and which named references pass the export filter.
    ''' </summary>
    <Fact>
    Public Sub SiteGroups_VolumeMaps_AndNamedRefFilter()
        ' The inactive group "Old" is listed first and holds TC10, but the lookup skips it.
        Dim groups As New SiteGroupsDef_cls
        groups.SiteGroups.Add(New SiteGroupDef_cls With {.Name = "Old", .Activ = False, .Members = New List(Of String) From {"TC10"}})
        groups.SiteGroups.Add(New SiteGroupDef_cls With {.Name = "Europe", .Members = New List(Of String) From {"tc20", "Tc10"}})
        groups.SiteGroups.Add(New SiteGroupDef_cls With {.Name = "Hub", .Members = New List(Of String) From {"tc10"}})
        ' The lookup ignores case and returns the first active group holding the site, so "Europe"
        ' wins over "Hub".
        Assert.Equal("Europe", groups.SiteGroupDefGetBySiteID("tc10").Name)
        Assert.Null(groups.SiteGroupDefGetBySiteID("tc99"))

        Dim group = groups.SiteGroups(1)
        ' With no client list any computer may run the check; with a list, the machine name must
        ' match one entry, and a lower-case wildcard such as "w*" still matches.
        Assert.True(group.ClientCanExecuteCheck())
        group.ClientsToExecuteTCMultiSiteCheck = {"no-such-host", Environment.MachineName.Substring(0, 1).ToLower & "*"}
        Assert.True(group.ClientCanExecuteCheck())
        group.ClientsToExecuteTCMultiSiteCheck = {"no-such-host"}
        Assert.False(group.ClientCanExecuteCheck())

        Dim volumes As New VolMapSite_cls From {
            New VolMap_cls With {.VolumeID = "vol1", .VolumePath = "/old/vol1", .Active = False},
            New VolMap_cls With {.VolumeID = "vol1", .VolumePath = "/mnt/vol1"},
            New VolMap_cls With {.VolumeID = "vol1", .VolumePath = "/mnt/vol1b"},
            New VolMap_cls With {.VolumeID = "vol2", .VolumePath = "/mnt/vol2", .Active = False}}
        ' Volume ids match without regard to case and inactive rules are ignored, so vol2, whose
        ' only rule is inactive, counts as absent.
        Assert.True(volumes.ActiveVolumeIDExist("VOL1"))
        Assert.False(volumes.ActiveVolumeIDExist("vol2"))
        ' Of two active rules for vol1, the first listed is returned.
        Assert.Equal("/mnt/vol1", volumes.GetActiveVolMapObjByVolumeID("Vol1").VolumePath)
        Assert.Null(volumes.GetActiveVolMapObjByVolumeID("vol2"))
        Assert.Equal("4 rules defined / 2 are activ", volumes.ToString())

        ' All three lists must match: the reference name, the file name in the system and the
        ' original file name, the last with bracket ranges.
        Dim filter As New NamedRef_FilterCondition_cls With {
            .ReferenceInculdeList = New List(Of String) From {"UGPART*"},
            .TcFile_NEInculdeList = New List(Of String) From {"*.prt"},
            .OrigFile_NEInculdeList = New List(Of String) From {"[a-m]*.prt", "x*"}}
        Dim ref As New NamedRef_Info_cls With {.NamedReference = "UGPART", .NamedRefTcPFile_name_NE = "pump_1a2b.prt", .NamedRefFileName_NE = "Pump.prt"}
        ' "Pump.prt" starts with p, outside a-m, and does not start with x, so it fails;
        ' "Flange.PRT" matches "[a-m]*.prt" without regard to case.
        Assert.False(filter(ref))
        ref.NamedRefFileName_NE = "Flange.PRT"
        Assert.True(filter(ref))
        ref.NamedRefTcPFile_name_NE = "pump_1a2b.jt"
        Assert.False(filter(ref))
        ' A list set to Nothing no longer restricts, so the .jt file passes again.
        filter.TcFile_NEInculdeList = Nothing
        Assert.True(filter(ref))
        ' TCFileObjectsOnly admits only references marked IsTCFileObject.
        filter.TCFileObjectsOnly = True
        Assert.False(filter(ref))
        ref.IsTCFileObject = True
        Assert.True(filter(ref))
        ref.NamedReference = "UGALTREP"
        Assert.False(filter(ref))
    End Sub

End Class
