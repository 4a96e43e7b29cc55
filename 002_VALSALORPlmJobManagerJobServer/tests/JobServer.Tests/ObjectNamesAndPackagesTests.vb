Imports System.IO
Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

''' <summary>
''' Object CLI names, job data packages and object data folders, run as a caller of 002 runs them.
''' </summary>
Public Class ObjectNamesAndPackagesTests

#Region "object CLI names"

    <Fact>
    Public Sub CliNames_ParseBuildAndPrint()
        ' A dataset name has the form @DB/item/rev/type/name. Its last segment serves as both
        ' ObjectId and ObjectName, the CLI type master maps to the TC type UGMASTER, IrNameCLI
        ' keeps the first three segments, and the file-system form joins the rest with "_".
        Dim ds = ObjectCliName_cls.Parse("@DB/P-100/A/master/P-100_A")
        Assert.Equal({"P-100", "A", "master", "P-100_A", "P-100_A"}, {ds.Item, ds.Rev, ds.ObjectTypeCLI, ds.ObjectId, ds.ObjectName})
        Assert.Equal("@DB/P-100/A/master/P-100_A", ds.ToString)
        Assert.Equal("UGMASTER", ds.ObjectTypeTC)
        Assert.Equal("@DB/P-100/A", ds.IrNameCLI)
        Assert.Equal("P-100_A_master_P-100_A", ds.ObjectCliName_FileSys)

        ' An item id holding "/" gets another separator, and the name parses back with it.
        Dim ir = ObjectCliName_cls.Parse(ObjectCliName_cls.ObjectCliName_gen("A/B", "1"))
        ' The chosen separator stands before both item and rev, while DefaultObjectCliName writes
        ' the plain "/" form @DB/A/B/1.
        Assert.Equal("@DB@A/B@1", ir.ToString)
        Assert.Equal({"A/B", "1", "@DB/A/B/1"}, {ir.Item, ir.Rev, ir.DefaultObjectCliName})
        ' Given the TC type UGMASTER, gen writes the CLI type master.
        Assert.Equal("@DB/P-100/A/master/P-100_A", ObjectCliName_cls.ObjectCliName_gen("P-100", "A", "P-100_A", "UGMASTER"))
        ' An empty item and an empty rev both become ###UNK###.
        Assert.Equal("@DB/###UNK###/###UNK###", ObjectCliName_cls.Build("", "").ToString)
        ' The id holds "/", "@", "#" and "|", so "$" is used as separator, although the id itself
        ' ends in "$". An item id alone gets the separator only in front.
        Assert.Equal("@DB$A/B@C#D|E$", ObjectCliName_cls.ItemIdCLI_gen("A/B@C#D|E$"))

        ' A native @FS name keeps the UNC path whole as Item, FS as Rev, and the file name as
        ' ObjectName.
        Dim native = ObjectCliName_cls.Parse("@FS/\\srv\share\part1.prt/FS")
        Assert.Equal({"\\srv\share\part1.prt", "FS", "part1.prt"}, {native.Item, native.Rev, native.ObjectName})

        ' A name starting with @DB counts as TC, one with @FS as NATIV, and a string with neither
        ' prefix as FromObject.
        Assert.Equal(IntegrationType_enum.TC, MyAppl_Standards.ObjectData.Prop.IsIntegrationType("@DB/P-100/A"))
        Assert.Equal(IntegrationType_enum.NATIV, MyAppl_Standards.ObjectData.Prop.IsIntegrationType("@FS/\\srv\share\part1.prt/FS"))
        Assert.Equal(IntegrationType_enum.FromObject, MyAppl_Standards.ObjectData.Prop.IsIntegrationType("gRjA9nTFx0oLrD"))
    End Sub

    <Fact>
    Public Sub DataSetTypes_MapInAllThreeDirections()
        ' Wraps the mapping so that each direction can be tried on several names in one array.
        Dim map = Function(name As String, dir As NameMapping.UGDataSetTypes_MapTcCli_Enum) NameMapping.DataSetTypes_MapTcCliName(name, dir)
        Dim toTc = NameMapping.UGDataSetTypes_MapTcCli_Enum.Cli_To_Tc
        Dim toCli = NameMapping.UGDataSetTypes_MapTcCli_Enum.Tc_To_Cli
        Dim toLog = NameMapping.UGDataSetTypes_MapTcCli_Enum.UgDataSetType_To_UgDataSetTypeNamesUsedInNxSyslogFiles

        ' Cli_To_Tc gives known CLI names their TC type; the unknown foo comes back upper-cased as
        ' FOO.
        Assert.Equal({"UGPART", "NXMotion", "CATPart", "FOO"}, {map("specification", toTc), map("cae_motion", toTc), map("catpart", toTc), map("foo", toTc)})
        ' Tc_To_Cli matches TC types in any case (NXMOTION, IDEASPART). The unknown UGFOO and
        ' NXBAR lose their UG or NX prefix and are lower-cased, and CATPart becomes catpart.
        Assert.Equal({"specification", "motion", "IdeasPart", "foo", "bar", "catpart"}, {map("UGPART", toCli), map("NXMOTION", toCli), map("IDEASPART", toCli), map("UGFOO", toCli), map("NXBAR", toCli), map("CATPart", toCli)})
        ' The third direction gives the long type texts used in NX syslog files. It accepts CLI
        ' names such as master and cae_motion as well as CAE_MESH in capitals.
        Assert.Equal({"UG master part file", "NX simulation file", "CAE mesh part file", "UG cae motion file"}, {map("master", toLog), map("motion", toLog), map("CAE_MESH", toLog), map("cae_motion", toLog)})
    End Sub

    <Fact>
    Public Sub CliNames_NotParsable_ParseThrowsAndTryParseAnswersFalse()
        ' A CHECKIN command string, a bare prefix, an empty string and Nothing are all rejected.
        For Each name In {"CHECKIN/CHANGESET/x/P-100", "@DB", "", Nothing}
            Dim parsed As ObjectCliName_cls = Nothing
            Assert.False(ObjectCliName_cls.TryParse(name, parsed), name)
            ' For each of these inputs TryParse still hands back an object, not Nothing, while
            ' answering False.
            Assert.NotNull(parsed)
            Assert.Throws(Of ArgumentException)(Sub() ObjectCliName_cls.Parse(name))
        Next
    End Sub

#End Region

#Region "job data packages"

    ''' <summary>
    ''' Builds a record from site SITE1 with the given puid, CLI name, class and process result
    ''' code; the result code is stored on ProcessData_Obj.
    ''' </summary>
    Private Shared Function NewObject(puid As String, cliName As String, objectClass As String, resultCode As String) As ObjectData_cls
        Dim o As New ObjectData_cls With {.ObjectFromSiteID = "SITE1", .ObjectPuid = puid, .ObjectCliName = cliName, .ObjectClass = objectClass}
        o.ProcessData_Obj.ProcessResultCode = resultCode
        Return o
    End Function

    <Fact>
    Public Sub Package_WrittenReadBackMovedAndDeleted()
        Dim jobDir = NewTempDir()
        Dim doneDir = Directory.CreateDirectory(Path.Combine(jobDir, "done")).FullName
        Dim package As New JobDataObjectsPackage_cls With {.JobData_Obj = New JobData_cls}
        ' A result code of two parts, OK-01 and ERR-12.
        Assert.True(package.AddObjectTry(NewObject("puidDS1", "@DB/P-100/A/master/P-100_A", "DS", "OK-01:ERR-12")))
        ' The umlauts, ß and € in the CLI name exercise the file encoding; this IR has an empty
        ' result code.
        Assert.True(package.AddObjectTry(NewObject("puidIR1", "@DB/Grüße-€/A", "IR", "")))

        Assert.True(package.WriteToXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData2Result_xml).ResultIsEverythingOk)
        Dim file_DPNE = JobDataObjectsPackage_cls.get_JobDataXml_DPNE(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData2Result_xml)
        Assert.Equal("JobData2Result.xml", Path.GetFileName(file_DPNE))
        Assert.Contains(CByte(&H80), File.ReadAllBytes(file_DPNE)) ' "€" in code page 1252

        ' Reading the same file type from the same folder gives a package equal to the one
        ' written.
        Dim read = JobDataObjectsPackage_cls.ReadFromXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData2Result_xml)
        Assert.Equal(package, read)
        Dim ds As ObjectData_cls = Nothing
        ' The key is built from a fresh record with the same puid, name and class, so the lookup
        ' works by value, not by instance.
        Assert.True(read.ObjectDataTryGet(ObjectDataUniqueIdentifier_cls.FromObjectData(NewObject("puidDS1", "@DB/P-100/A/master/P-100_A", "DS", "")), ds))
        ' After the round trip the code OK-01:ERR-12 reads as ERR-12, and the column status shows
        ' D.ERR.
        Assert.Equal({"ERR-12", "D.ERR"}, {ds.ProcessData_Obj.ProcessResultCode, ds.ObjectProcStateColStatusCur})
        Dim ir = read.ObjectDataSet_Obj.Values.Single(Function(o) o.ObjectPuid = "puidIR1")
        ' The empty code comes back as UNK-01 with status D, and the name with € is unchanged.
        Assert.Equal({"@DB/Grüße-€/A", "UNK-01", "D"}, {ir.ObjectCliName, ir.ProcessData_Obj.ProcessResultCode, ir.ObjectProcStateColStatusCur})
        ' No end time was set, so writing fills ProcessEntireTimeEnd with the current time; the
        ' next test shows that a time already set is kept.
        Assert.InRange(read.JobData_Obj.ProcessEntireTimeEnd, Now.AddMinutes(-5), Now)
        ' The same records added in another order: an equal set with an equal hash.
        Dim reordered As New ObjectDataSet_cls
        ' Reverse yields the two records in the opposite order to how they were added.
        For Each o In package.ObjectDataSet_Obj.Values.Reverse
            reordered.AddObjectTry(o)
        Next
        Assert.True(package.ObjectDataSet_Obj.Equals(reordered))
        Assert.Equal(package.ObjectDataSet_Obj.GetHashCode, reordered.GetHashCode)

        ' MoveToXml puts the file into doneDir and removes it from jobDir.
        Assert.True(package.MoveToXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData2Result_xml, doneDir).ResultIsEverythingOk)
        Assert.False(File.Exists(file_DPNE))
        ' DeleteXml answers True and leaves doneDir empty.
        Assert.True(JobDataObjectsPackage_cls.DeleteXml(doneDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData2Result_xml))
        Assert.Empty(Directory.GetFiles(doneDir))
    End Sub

    <Fact>
    Public Sub Package_WriteKeepsASetEndTime_AndFailsIntoTheResult()
        Dim jobDir = NewTempDir()
        Dim endTime = Now.AddDays(-2)
        Dim package As New JobDataObjectsPackage_cls With {.JobData_Obj = New JobData_cls With {.ProcessEntireTimeEnd = endTime}}
        ' An end time two days in the past is kept as written and not replaced by the current
        ' time.
        Assert.True(package.WriteToXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData1ToProcess_xml).ResultIsEverythingOk)
        Assert.Equal(endTime, JobDataObjectsPackage_cls.ReadFromXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData1ToProcess_xml).JobData_Obj.ProcessEntireTimeEnd)
        ' A package without job data is written too.
        Assert.True(New JobDataObjectsPackage_cls().WriteToXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData3Temp_xml).ResultIsEverythingOk)

        ' A folder that does not exist: write and move report it, read gives Nothing.
        Dim missing = Path.Combine(jobDir, "missing")
        ' Writing into a folder that is not there returns the exception in Ex rather than throwing
        ' it.
        Assert.NotNull(package.WriteToXml(missing, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData3Temp_xml).Ex)
        ' Reading from the missing folder gives Nothing.
        Assert.Null(JobDataObjectsPackage_cls.ReadFromXml(missing, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData3Temp_xml))
        ' Moving into the missing folder also reports the failure through Ex.
        Assert.NotNull(package.MoveToXml(jobDir, JobDataObjectsPackage_cls.JobDataXmlFileType.JobData1ToProcess_xml, missing).Ex)
    End Sub

    <Fact>
    Public Sub ObjectSet_KeysAddUpdateAndLookUp()
        Dim package As New JobDataObjectsPackage_cls With {.JobData_Obj = New JobData_cls}
        Dim first = NewObject("puid1", "@DB/P-100/A", "I", "")
        Assert.True(package.AddObjectTry(first))
        ' The puid, name and class are the same as first's, so the add is refused and the first
        ' record stays.
        Assert.False(package.AddObjectTry(NewObject("puid1", "@DB/P-100/A", "I", "OK-01")))
        ' The same puid in another class is another object.
        Assert.True(package.AddObjectTry(NewObject("puid1", "@DB/P-100/A", "IR", "")))

        Dim found As ObjectData_cls = Nothing
        Dim key = ObjectDataUniqueIdentifier_cls.FromObjectData(first)
        Assert.True(package.ObjectDataTryGet(key, found))
        ' The lookup returns the stored instance itself.
        Assert.Same(first, found)
        Dim updated = NewObject("puid1", "@DB/P-100/A", "I", "WRN-02")
        package.AddOrUpdateObject(updated)
        Assert.True(package.ObjectDataTryGet(key, found))
        Assert.Same(updated, found)
        Assert.Equal(2, package.ObjectDataSet_Obj.Count)

        ' Keys without a puid fall back to the table id, then to the CLI name.
        Dim id = Guid.NewGuid
        Assert.Equal(id.ToString, ObjectDataUniqueIdentifier_cls.FromObjectData(New ObjectData_cls With {.Objects_tbl_ID = id, .ObjectCliName = "@DB/P-1/A"}).ObjectPuid)
        Assert.Equal("@DB/P-1/A", ObjectDataUniqueIdentifier_cls.FromObjectData(New ObjectData_cls With {.ObjectCliName = "@DB/P-1/A"}).ObjectPuid)

        ' An Item that is not there, and one whose master dataset is there.
        Assert.False(package.ObjectDataTryGet(ObjectDataUniqueIdentifier_cls.FromObjectData(NewObject("puid9", "@DB/P-900/A", "I", "")), found))
        Dim master = NewObject("puidDS2", "@DB/P-200/A/master/P-200_A", "DS", "")
        Assert.True(package.AddObjectTry(master))
        ' With no Item record for P-200/A, an Item key finds the master dataset of that item and
        ' revision.
        Assert.True(package.ObjectDataTryGet(ObjectDataUniqueIdentifier_cls.FromObjectData(NewObject("puid2", "@DB/P-200/A", "I", "")), found))
        Assert.Same(master, found)
        ' The same puid under another name is another object.
        Assert.True(package.AddObjectTry(NewObject("puidDS2", "@DB/P-200/B/master/P-200_B", "DS", "")))
        ' An Item key built by hand, without a puid, for an item that is not in the package.
        Dim itemKey As New ObjectDataUniqueIdentifier_cls With {.ObjectClass = ObjectClass_enum.I, .CLIName = ObjectCliName_cls.Parse("@DB/W-300/B")}
        Assert.False(package.ObjectDataTryGet(itemKey, found))
        ' A record with no puid, table id or CLI name: its key gets an empty name.
        Assert.True(package.AddObjectTry(New ObjectData_cls With {.ObjectClass = "I"}))
        ' The record whose key has an empty name does not match the W-300 key either, and the
        ' package holding it can still be written.
        Assert.False(package.ObjectDataTryGet(itemKey, found))
        Assert.True(package.WriteToXml(NewTempDir(), JobDataObjectsPackage_cls.JobDataXmlFileType.JobData3Temp_xml).ResultIsEverythingOk)
    End Sub

    <Fact>
    Public Sub BomDataAndPostActions_SavedAndReadBack()
        Dim dir = NewTempDir()
        Dim bom As New BOMData_cls
        ' The header gets a ß in the notes and no CreationDateTime; there is one line with a
        ' decimal quantity and one occurrence note.
        bom.BOMHeader_Obj.IsPrecise = True
        bom.BOMHeader_Obj.Notes = "Größe"
        Dim line As New BOMLine_cls With {.Pseq = "10", .BOML_qty_val = 2.5, .BOML_child_itemc = 3}
        line.BOMLine_OcNs_Obj.Add(New BOMLine_OcN_cls With {.Name = "pos", .Value = "A1"})
        bom.BOMLines_Obj.BOMLines.Add(line)
        bom.SaveAsXml(Path.Combine(dir, "bom.xml"))

        Dim bomRead = BOMData_cls.ReadFromXml(Path.Combine(dir, "bom.xml"))
        Assert.Equal(True, bomRead.BOMHeader_Obj.IsPrecise)
        ' Nullable fields left unset stay Nothing after reading, here the creation date and,
        ' below, a transform value.
        Assert.Null(bomRead.BOMHeader_Obj.CreationDateTime)
        Assert.Equal("Größe", bomRead.BOMHeader_Obj.Notes)
        Dim lineRead = bomRead.BOMLines_Obj.BOMLines.Single
        Assert.Equal({"10", "pos", "A1"}, {lineRead.Pseq, lineRead.BOMLine_OcNs_Obj.Single.Name, lineRead.BOMLine_OcNs_Obj.Single.Value})
        Assert.Equal(2.5, lineRead.BOML_qty_val)
        Assert.Equal(3, lineRead.BOML_child_itemc)
        Assert.Null(lineRead.BOML_trf_rot00)

        Dim post As New JobData4PostAction_cls
        Dim action As New PostAction_cls(Guid.NewGuid, "P-100/A", PostActionEnum.Update)
        action.ObjectDataToUpdate.Add(New ObjectDataToUpdate_cls("Status", "released"))
        post.PostActions.Add(action)
        ' The post-actions file is saved under the name from JobData3PostAction_NE.
        post.SaveAsXml(Path.Combine(dir, JobData4PostAction_cls.JobData3PostAction_NE))

        Dim postRead = JobData4PostAction_cls.ReadFromXml(Path.Combine(dir, JobData4PostAction_cls.JobData3PostAction_NE)).PostActions.Single
        Assert.Equal({action.ObjectTableID.ToString, "P-100/A", action.PostAction.ToString}, {postRead.ObjectTableID.ToString, postRead.ObjectNameForOutput, postRead.PostAction.ToString})
        ' The column name and value of the update survive the round trip.
        Assert.Equal({"Status", "released"}, {postRead.ObjectDataToUpdate.Single.SQLColumnName, CStr(postRead.ObjectDataToUpdate.Single.Value)})
    End Sub

#End Region

#Region "object data folders"

    <Fact>
    Public Sub ObjectDataFolders_ForTcAndNativeObjects()
        Dim root = NewTempDir()
        ' The site id TC:Site1 becomes the folder TC_Site1; the CLI item P-100. ends in a dot.
        Dim tc As New ObjectData_cls With {.ObjectFromSiteID = "TC:Site1", .ObjectCliName = "@DB/P-100./A/master/P-100_A"}
        tc.ObjectIr.ir_ObjectId = "P-200/B"
        Assert.Equal(Path.Combine(root, "TC_Site1"), ObjectDataTools_cls.JobMgrDataOrg_ObjectData_GetSiteRootDir_DP(root, tc, "#ObjectFromSiteID#"))
        ' With width 3, the first level is P-1, the first three characters of the item. The item
        ' folder reads P-100_x for P-100., and the revision A follows.
        Assert.Equal(Path.Combine(root, "TC_Site1", "P-1", "P-100_x", "A"), ObjectDataTools_cls.JobMgrDataOrg_ObjectData_RootDir_DP(root, tc, 3, "#ObjectFromSiteID#"))
        ' With the last argument True, the item comes from ObjectIr's id P-200 rather than the CLI
        ' name. Width 7 pads it to P-200__, the item folder gets the v2 suffix, and "Data" takes
        ' the place of the site folder.
        Assert.Equal(Path.Combine(root, "Data", "P-200__", "P-200_v2", "A"), ObjectDataTools_cls.JobMgrDataOrg_ObjectData_RootDir_DP(root, tc, 7, "Data", "v2", Nothing, True))

        Dim native As New ObjectData_cls With {.ObjectFromSiteID = "FS1", .ObjectCliName = "@FS/\\srv\share\part1.prt/FS", .ObjectFs_Vol = "VOL1", .ObjectFs_NE = "part1.prt"}
        ' Native objects go under their volume and their file name without extension.
        Assert.Equal(Path.Combine(root, "Native", "VOL1", "part1"), ObjectDataTools_cls.JobMgrDataOrg_ObjectData_RootDir_DP(root, native, 3, "Native"))
        ' The suffix _old is appended to the site folder name FS1.
        Assert.Equal(Path.Combine(root, "FS1") & "_old", ObjectDataTools_cls.JobMgrDataOrg_ObjectData_GetSiteRootDir_DP(root, native, "#ObjectFromSiteID#", "_old"))
    End Sub

#End Region

End Class
