Imports System.IO
Imports System.Text
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.Tools
Imports Xunit

''' <summary>
''' Each test builds its records in memory and checks what they derive from a few set values. Real
''' files are written only in fresh folders from NewTempDir, so nothing is shared between the tests.
''' </summary>
Public Class SmallRecordsTests

    ''' <summary>
    ''' Job 9: a Solid Edge assembly file as the import records it — dataset and reference type,
    ''' its references, and the MD5 of the file.
    ''' </summary>
    <Fact>
    Public Sub SolidEdgeAssembly_IsRecordedWithTypesReferencesAndHash()
        ' A new folder per run keeps the hashed file and the missing.asm path below from meeting
        ' files of other runs.
        Dim dir = NewTempDir()
        ' The extension is upper case on purpose: the asserts still expect type ASM and File_E
        ' ".asm".
        Dim asm_DPNE = Path.Combine(dir, "X-100_Pump.ASM")
        ' The expected hash on the next line belongs to exactly this content, so changing the text
        ' means changing that value.
        File.WriteAllText(asm_DPNE, "solid edge assembly")
        ' Sixteen upper-case hex pairs joined by dashes, the form both FileHashCode and the
        ' HashCode helper are expected to return.
        Dim md5 = "FD-2B-B7-3C-EE-B8-F8-DA-1E-71-B4-DE-FB-91-6A-87"
        ' Objects_tbl_ID is set because each reference records it as its parent id. ObjectFs_DPNE
        ' is the file that the type, extension and hash are taken from.
        Dim objectData As New ObjectData_cls With {.Objects_tbl_ID = Guid.NewGuid(), .ObjectFs_DPNE = asm_DPNE}

        Dim solidEdge As New SolidEdge_cls(objectData)
        ' DSObjectName joins ItemIDWithPrefix and RevID with a slash, so "X-100" and "A" give
        ' "X-100/A".
        solidEdge.SolidEdgeItemRevProps.ItemIDWithPrefix = "X-100"
        solidEdge.SolidEdgeItemRevProps.RevID = "A"
        ' Only the child path and the link nature are passed; the parent id and parent file come
        ' from the object data. The child file is never written.
        solidEdge.AddReference(Path.Combine(dir, "X-101_Shaft.par"), SENatureLinkEnum.BOM)
        Assert.Equal(ObjectFiltering.SolidEdgeTypeEnum.ASM, solidEdge.SolidEdgeType)
        Assert.Equal("X-100/A", solidEdge.DSObjectName)
        ' Single throws unless exactly one reference was recorded by the one AddReference call.
        Dim reference = solidEdge.SolidEdgeReferences.Single()
        Assert.Equal({objectData.Objects_tbl_ID.ToString, asm_DPNE, Path.Combine(dir, "X-101_Shaft.par"), "BOM"},
                     {reference.ParentObjects_tbl_ID.ToString, reference.ParentFile_DPNE, reference.ChildFile_DPNE, reference.NatureLink.ToString})

        Dim props = solidEdge.SolidEdgeProperties
        ' The expected extension is the lower-case ".asm", although the file was named ".ASM".
        Assert.Equal({"SE Assembly", "SE-assembly", "IMAN_specification", ".asm", "X", "x"},
                     {props.DSObjectType, props.DSReferenceType, props.DSReleationType, props.File_E, props.FileNamePrefix, props.PartNature})
        Assert.Equal(md5, props.FileHashCode)
        Assert.Equal(md5, MyAppl_Standards.Files.Prop.HashCode(asm_DPNE))
        ' A file that does not exist gives an empty hash rather than an exception.
        Assert.Equal("", MyAppl_Standards.Files.Prop.HashCode(Path.Combine(dir, "missing.asm")))

        ' The part has no id and no item properties, and shaft.par is never written, so it shows
        ' the defaults.
        Dim part As New SolidEdge_cls(New ObjectData_cls With {.ObjectFs_DPNE = Path.Combine(dir, "shaft.par")})
        ' The empty FileHashCode follows from the missing file, as with missing.asm. Prefix "" and
        ' nature "01" contrast with the assembly's "X" and "x".
        Assert.Equal({"PAR", "SE Part", "SE-part", "", "01", ""},
                     {part.SolidEdgeType.ToString, part.SolidEdgeProperties.DSObjectType, part.SolidEdgeProperties.DSReferenceType,
                      part.SolidEdgeProperties.FileNamePrefix, part.SolidEdgeProperties.PartNature, part.SolidEdgeProperties.FileHashCode})
    End Sub

    ''' <summary>
    ''' Job 9: dataset versions, drawing full texts, a dataset list written to a file and read back,
    ''' and item/revision names.
    ''' </summary>
    <Fact>
    Public Sub VersionsDrawingTextsDatasetListAndItemRevisions()
        Dim versions As New DatasetVersions_cls
        For Each sequence In {5, -1, 3, 8}
            versions.DatasetVersions.Add(New DatasetVersion_cls With {.Sequence = sequence, .DataSetPuid = "v" & sequence})
        Next
        ' The asserts expect ranking by Sequence with the highest last: 8 is last, 5 second-last
        ' and 3 third-last. The -1 entry is not counted, so four entries still fail the check for
        ' 4, and NLastDatasetVersionGet(4) gives Nothing.
        Assert.True(versions.HasAtLeast2DatasetVersions())
        Assert.False(versions.HasAtLeastNDatasetVersions(4))
        Assert.Equal("v5", versions.SecondLastDatasetVersionGet().DataSetPuid)
        Assert.Equal("v3", versions.NLastDatasetVersionGet(3).DataSetPuid)
        Assert.Null(versions.NLastDatasetVersionGet(4))

        Dim drawing As New DrawingIndexingSearch_cls
        For Each v In {("1", DrawingIndexingTypeEnum.TXT, "PUMP"), ("1", DrawingIndexingTypeEnum.DIM, "25"), ("2", DrawingIndexingTypeEnum.TXT, "NOTE"),
                       ("1", DrawingIndexingTypeEnum.TXT, "PUMP"), ("1", DrawingIndexingTypeEnum.PMI, "Ra 3.2")}
            drawing.DrawingIndexingValues.Add(New DrawingIndexingValue_cls With {.inSheet = v.Item1, .Type = v.Item2, .Value = v.Item3})
        Next
        ' Sheets appear in first-seen order, and each value is joined with a leading space. Sheet
        ' 1 gives " PUMP 25 Ra 3.2", with PUMP kept once; its text part is " PUMP" (TXT only) and
        ' its non-text part " 25 Ra 3.2" (DIM and PMI). Sheet 2's non-text part is empty.
        Assert.Equal({"1| PUMP 25 Ra 3.2| PUMP| 25 Ra 3.2", "2| NOTE| NOTE| "},
                     drawing.DrawingIndexingValuesFullText.Select(Function(t) $"{t.inSheet}|{t.AllValues}|{t.AllText}|{t.AllNonText}"))

        Dim ds1 As New DS_cls With {.DatasetName = "4711/A", .DatasetCliName = "@DB/4711/A/UGMASTER/4711/A", .DatasetObjectType = "UGMASTER"}
        ' The text is split at its last slash: item "DIN/912/M8", revision "B".
        Assert.Equal(JF_Tools.ResState_Enum.Success, ds1.Ir.Item_and_Rev_Parse_from_ItemNameRev("DIN/912/M8/B"))
        ' Site, a negative rank and a date are set so that the round trip can show they survive.
        ds1.Ir.ObjectFromSiteID = "tc10" : ds1.Ir.ir_Rank = -1 : ds1.Ir.IrCreateDate = Today.AddDays(-3)
        Assert.Equal({"DIN/912/M8", "B", "DIN/912/M8/B"}, {ds1.Ir.ItemName, ds1.Ir.Rev, ds1.Ir.ItemIdIrId_forOutput})
        Dim ds2 As New DS_cls
        ' Without a slash nothing is split: the whole text becomes the item name, the revision
        ' stays empty, and the result is NothingDone.
        Assert.Equal(JF_Tools.ResState_Enum.NothingDone, ds2.Ir.Item_and_Rev_Parse_from_ItemNameRev("4712"))
        Assert.Equal({"4712", "", "4712"}, {ds2.Ir.ItemName, ds2.Ir.Rev, ds2.Ir.ItemIdIrId_forOutput})
        ' An Ir with nothing set prints placeholders instead of an empty pair.
        Assert.Equal("ItemId?/IrId?", New Ir_cls().ItemIdIrId_forOutput)

        Dim list_DPNE = Path.Combine(NewTempDir(), "datasets.xml")
        ' VB needs Call to invoke a method directly on a New expression.
        Call New DsList_cls From {ds1, ds2}.Serialize(list_DPNE)
        Dim back = DsList_cls.Deserialize(list_DPNE)
        ' The full name is the site, ":Cli:", then the CLI name; ds2 has neither, which leaves
        ' ":Cli:".
        Assert.Equal({"tc10:Cli:@DB/4711/A/UGMASTER/4711/A", ":Cli:"}, back.Select(Function(d) d.ObjectFromSite_DataSetCliName_fullname))
        Assert.Equal(ds1.Ir.ToString(), back(0).Ir.ToString())
        Assert.Equal(-1, back(0).Ir.ir_Rank)
        ' ds2 never had a rank, so after the round trip it stays Nothing instead of becoming 0.
        Assert.Null(back(1).Ir.ir_Rank)
        ' A missing list file gives Nothing, not an exception.
        Assert.Null(DsList_cls.Deserialize(Path.Combine(NewTempDir(), "none.xml")))
    End Sub

    ''' <summary>
    ''' Job 9: info lines as the job log prints them, and the mail server's password, kept encrypted
    ''' in its XML and read back as plain text.
    ''' </summary>
    <Fact>
    Public Sub PrintLines_AndMailPasswordStoredEncrypted()
        ' The name column is 34 characters, filled with dots and followed by ": ".
        Dim label = "Object" & New String("."c, 28) & ": "
        ' The trailing line break and blank are trimmed from the value.
        Assert.Equal(label & "4711/A", MyAppl_Standards.PrintObject.ObjectText("Object", "4711/A" & vbCrLf & " "))
        Assert.Equal(label, MyAppl_Standards.PrintObject.ObjectText("Object", Nothing))
        ' Blank and whitespace-only lines are dropped, as is the trailing break. Each further line
        ' is indented by 34 spaces so it sits under the first.
        Assert.Equal(label & "line 1" & vbCrLf & New String(" "c, 34) & "line 2",
                     MyAppl_Standards.PrintObject.ObjectText("Object", New StringBuilder("line 1" & vbCrLf & "  " & vbCrLf & vbCrLf & "line 2" & vbCrLf)))
        ' LF-only input gives the same CRLF-joined output.
        Assert.Equal(label & "line 1" & vbCrLf & New String(" "c, 34) & "line 2",
                     MyAppl_Standards.PrintObject.ObjectText("Object", New StringBuilder("line 1" & vbLf & "  " & vbLf & vbLf & "line 2" & vbLf)))
        ' A 40-character name is cut to 33 characters plus "~", which keeps the 34-character
        ' column.
        Assert.Equal(New String("A"c, 33) & "~: 1", MyAppl_Standards.PrintObject.ObjectText(New String("A"c, 40), 1))

        Dim config As New MailServerConfig_cls With {.Name = "main"}
        config.Smtp.Server = "smtp.example.org" : config.Smtp.Port = 25 : config.Smtp.User = "jm"
        config.Smtp.Password = "s3cret!"
        Dim xml = JF_Tools.ObjectToXml(config)
        Assert.DoesNotContain("s3cret!", xml)
        ' Password returns the stored encrypted text, and that is what the XML holds.
        Assert.Contains(config.Smtp.Password, xml)
        Dim back = JF_Tools.ObjectFromXml(Of MailServerConfig_cls)(xml)
        Assert.Equal("s3cret!", back.Smtp.Password_Plaintext)
        ' The encrypted text is unchanged after the round trip, so reading the XML does not
        ' encrypt it a second time.
        Assert.Equal(config.Smtp.Password, back.Smtp.Password)
        ' SSL was never set and shows False; the password is not part of the text.
        Assert.Equal("Server [smtp.example.org:25], User [jm], SSL [False]", back.Smtp.ToString())
    End Sub

End Class
