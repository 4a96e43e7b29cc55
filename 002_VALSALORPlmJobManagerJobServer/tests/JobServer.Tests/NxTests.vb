Imports System.IO
Imports VALSALOR.PlmJobManager.JobServer
Imports VALSALOR.Tools
Imports Xunit

''' <summary>
''' NX jobs: the assembly structure read through the ugpc stand-in, the native rename through the
''' NxRenamePrt stand-in, NX id strings and version texts. NxBOM_Analyse finds ugpc.exe through
''' %UGII_BASE_DIR%, which each test here sets to a folder of its own and restores afterwards, so
''' these tests stay in this one class.
''' </summary>
Public Class NxTests
    Implements IDisposable

    Private ReadOnly UgiiBaseDirBefore As String = Environment.GetEnvironmentVariable("UGII_BASE_DIR")

    Public Sub New()
        Dim base = NewTempDir()
        Directory.CreateDirectory(Path.Combine(base, "NXBIN"))
        File.Copy(StandIn("ugpc"), Path.Combine(base, "NXBIN", "ugpc.exe"))
        Environment.SetEnvironmentVariable("UGII_BASE_DIR", base)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("UGII_BASE_DIR", UgiiBaseDirBefore)
    End Sub

    ''' <summary>
    ''' The built stand-in program stubs/name/bin/(configuration of this test)/name.exe.
    ''' </summary>
    Private Shared Function StandIn(name As String) As String
        Dim buildDir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar))
        Dim root = buildDir
        While Not Directory.Exists(Path.Combine(root.FullName, "stubs"))
            root = root.Parent
        End While
        Return Path.Combine(root.FullName, "stubs", name, "bin", buildDir.Parent.Name, buildDir.Name, name & ".exe")
    End Function

    ''' <summary>
    ''' A part of the ugpc stand-in: a text file listing its components.
    ''' </summary>
    Private Shared Sub WritePart(part As String, ParamArray comps As String())
        Directory.CreateDirectory(Path.GetDirectoryName(part))
        File.WriteAllLines(part, comps)
    End Sub

    <Fact>
    Sub NxBOM_ReadsAssemblyFoundThroughLoadOptionsAndKeepsItInCache()
        Dim dir = NewTempDir()
        Dim top = Path.Combine(dir, "top", "top_asm.prt")
        Dim subAsm = Path.Combine(dir, "sub", "sub_asm.prt")
        Dim plate = Path.Combine(dir, "top", "plate.prt")
        Dim bolt = Path.Combine(dir, "lib", "std", "bolt.prt")
        WritePart(top, "sub_asm.prt", "sub_asm.prt", "plate.prt", "bolt.prt")
        WritePart(subAsm, "bolt.prt", "bolt.prt", "bolt.prt")
        WritePart(plate)
        WritePart(bolt)
        ' sub_asm is found through a ${VAR} entry, bolt through a "..." entry (a subfolder of lib)
        Dim subVar = "NXTESTS_SUB_" & Guid.NewGuid().ToString("N")
        Environment.SetEnvironmentVariable(subVar, Path.Combine(dir, "sub"))
        Dim loadOptions = Path.Combine(dir, "load_options.def")
        File.WriteAllText(loadOptions, $"LoadOptions_SearchPaths: {Path.Combine(dir, "lib")}\... ${{{subVar}}}\")
        Dim site As New SiteDef_cls With {.NativeNXLoadOptions_DPNE = loadOptions, .NativeMetaDataRoot_DP = Path.Combine(dir, "meta"),
                                          .NativeBOM_DoReadFromCache = True, .NativeBOM_DoWriteFile = True}
        Try
            Dim node = NxBOM_Analyse.RunShared(top, site)

            Assert.Equal(top, node.Part.Name)
            Assert.Equal({$"{subAsm} x 2", $"{plate} x 1", $"{bolt} x 1"}, node.ChildNodes.Select(Function(n) $"{n.Part.Name} x {n.Part.Count}"))
            Assert.Equal($"{bolt} x 3", node.ChildNodes.First.ChildNodes.Select(Function(n) $"{n.Part.Name} x {n.Part.Count}").Single)
            Assert.Equal(2, node.LevelsN)
            Assert.Equal(10, node.CompsN)
            Assert.Equal({subAsm, bolt, plate}, node.UniquePartList)
            Assert.Equal(3, node.CompsUniqueN)
            Assert.Equal(top & " x 1", File.ReadLines(Path.Combine(dir, "meta", "top", "top_asm_APStrc.txt")).First)

            ' with the cache off a changed component is read again too, and the cache then holds it
            WritePart(subAsm, "bolt.prt")
            NxBOM_Analyse.RunShared(top, loadOptions, "", False, False)
            Assert.Equal(1, NxBOM_Analyse.RunShared(subAsm, loadOptions, "", True, False).ChildNodes.Single.Part.Count)

            ' with the cache off the changed part is read again, and the cache then holds it
            WritePart(top, "plate.prt")
            Dim reread = NxBOM_Analyse.RunShared(top, loadOptions, "", False, False)
            Assert.Equal({plate}, reread.ChildNodes.Select(Function(n) n.Part.Name))

            ' the part is gone: only the cache still knows it
            File.Delete(top)
            Assert.Same(reread, NxBOM_Analyse.RunShared(top, loadOptions, "", True, False))
            Assert.Null(NxBOM_Analyse.RunShared(top, loadOptions, "", False, False))
        Finally
            Environment.SetEnvironmentVariable(subVar, Nothing)
        End Try
    End Sub

    <Fact>
    Sub NxBOM_WithoutUgpcIsAnInstallationError()
        Dim piece = Path.Combine(NewTempDir(), "piece.prt")
        WritePart(piece)
        Environment.SetEnvironmentVariable("UGII_BASE_DIR", NewTempDir())

        Dim analyse As New NxBOM_Analyse
        Assert.Null(analyse.Run(piece, "", "", False, True))
        Assert.Equal(JF_ErrHandler_cls.Appl_ErrMsg_Enum.NX_InstalatationErr, analyse.RunResult_r.ErrMsg_enum)
    End Sub

    <Fact>
    Sub NxBOM_PartOfABOMLineKeepsTheSpaceInItsName()
        Assert.Equal("C:\parts folder\Teil 0722.prt", NxBOM_Analyse.GetPart_DPNE("   C:\parts folder\Teil 0722.prt X 2"))
    End Sub

    <Fact>
    Sub NxNativeRename_RenamesAssembliesWithoutAsmAndTheReferencesToThem()
        ' a folder and an assembly with a space in their names
        Dim dir = Path.Combine(NewTempDir(), "parts folder")
        WritePart(Path.Combine(dir, "frame_asm.prt"), "front wheel_asm.prt", "bolt.prt")
        WritePart(Path.Combine(dir, "front wheel_asm.prt"), "bolt.prt")
        WritePart(Path.Combine(dir, "bolt.prt"))
        ' First a run on another folder with a rename program that is not there: the part is kept.
        Dim failDir = NewTempDir()
        WritePart(Path.Combine(failDir, "gear_asm.prt"))
        Assert.False(NxNativeRenamePrt_cls.RunShared(failDir, Path.Combine(failDir, "no-such-program")).ResultIsEverythingOk)
        Assert.True(File.Exists(Path.Combine(failDir, "gear_asm.prt")))

        Dim result = NxNativeRenamePrt_cls.RunShared(dir, StandIn("NxRenamePrt"))

        Assert.True(result.ResultIsEverythingOk)
        Assert.Equal({"bolt.prt", "frame.prt", "front wheel.prt"}, Directory.GetFiles(dir, "*.prt").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal({"front wheel.prt", "bolt.prt"}, File.ReadAllLines(Path.Combine(dir, "frame.prt")))
        Assert.Equal({"bolt.prt"}, File.ReadAllLines(Path.Combine(dir, "front wheel.prt")))
    End Sub

    <Fact>
    Sub NxIdStringsAndVersionTexts()
        Dim ids As New NxTcMgrIntgrParseIds_cls("PN=4711-01 PRN=B AN=4711-01/B PH=wQfJ PRH=wUfJ RT=UGMASTER AT=UGPART AUID=gXaB")
        Assert.Equal({"4711-01", "B", "4711-01/B", "wQfJ", "wUfJ", "UGMASTER", "UGPART", "gXaB"},
                     {ids.Ir.ItemName, ids.Ir.Rev, ids.DataSetName, ids.PHvalueIsItemIdpuid, ids.PRHvalueIsRevIdpuid, ids.RTvalue, ids.ATvalue, ids.AUIDvalue})
        Assert.True(ids.Equals(New NxTcMgrIntgrParseIds_cls("PN=4711-01 PRN=b AN=4711-01/b PH=other")))
        Assert.False(ids.Equals(New NxTcMgrIntgrParseIds_cls("PN=4711-01 PRN=C AN=4711-01/C")))

        Dim version As New NXVersionInfo_cls With {.UGII_PRODUCT_NAME = "NX", .UGII_VERSION = "v10", .UGII_MINOR_VERSION = "0", .UGII_FULL_VERSION = "v10.0.3.5",
                                                   .UGII_FULL_VERSION_AllDetails = "NX 10.0.3.5 MP4 Revised, 08Aug16.  See Hotfix letter for detailed list of fixes."}
        Assert.Equal({"NX V10", "NX V10.0", "10.0.3.5", "MP4 Revised, 08Aug16"},
                     {version.NX_VERSION, version.NX_VERSION_forSAPECTR, version.UGII_FULL_VERSION_NoV, version.UGII_FULL_VERSION_Detail})
    End Sub

End Class
