' Runs the NX command-line tool ugpc.exe on a part file, captures its indented BOM text and turns
' it into a tree of nodes with level and instance counts. Run is the entry point: it either
' returns a node cached from an earlier call, or calls NxBOMReadFromPart to run the tool, then
' NxBOMStructureAnalyze to parse the text through NxBOMReader_cls and optionally save it, and then
' AddToDic to index the new tree by part name. The cache is a Shared dictionary that every
' constructor call replaces, and RunShared builds a new instance whenever the load-options file
' changes. NxBOMNode_cls and NxBOM_cls derive their counts from the tree on demand and keep the
' flattened lists once built. Option Compare Text makes the = and <> string comparisons in this
' file case-insensitive.
Option Compare Text

Imports VALSALOR.PlmJobManager.Jm
Imports System.IO
Imports VALSALOR.Tools
Imports NLog


Public Class NxBOM_Analyse
    ''' <summary>
    ''' Shared by all instances, but every constructor call assigns a new empty dictionary, so
    ''' creating any NxBOM_Analyse, including through Instance, discards the nodes cached by the
    ''' others. Keys are part names from the BOM, and the dictionary compares them case-sensitively
    ''' despite Option Compare Text.
    ''' </summary>
    Private Shared NxBOMNodeCache As Dictionary(Of String, NxBOMNode_cls)
    Private levelMax As Integer
    ''' <summary>
    ''' Result of the last tool run started by Run; when Run answers from the cache it keeps the
    ''' value from an earlier call.
    ''' </summary>
    Public RunResult_r As New VALSALOR.Tools.JF_Return_cls

    Sub New()
        NxBOMNodeCache = New Dictionary(Of String, NxBOMNode_cls)
    End Sub

    ''' <summary>
    ''' Takes the load-options file, metadata root and the two read-cache and write-file switches
    ''' from the site definition.
    ''' </summary>
    Public Shared Function RunShared(Part_DPNE_p As String, SiteDef_Obj As SiteDef_cls) As NxBOMNode_cls
        Return RunShared(Part_DPNE_p, SiteDef_Obj.NativeNXLoadOptions_DPNE, SiteDef_Obj.NativeMetaDataRoot_DP, SiteDef_Obj.NativeBOM_DoReadFromCache, SiteDef_Obj.NativeBOM_DoWriteFile)
    End Function

    Private Shared GetChildIndex As Integer

    ''' <summary>
    ''' Keeps one instance in a Static local and rebuilds it when the load-options path differs,
    ''' ignoring case, from the last one seen, which also empties the shared cache. On the first
    ''' call the stored path is Nothing, which VB treats as equal to "", so an empty path skips the
    ''' first branch and the null check below creates the instance.
    ''' </summary>
    Public Shared Function RunShared(Part_DPNE_p As String, UGII_LOAD_OPTION_DPNE_p As String, NativeMetaDataRoot_DP_p As String, NativeBOM_DoReadFromCache_p As Boolean, NativeBOM_DoWriteFile_p As Boolean) As NxBOMNode_cls
        Static This As NxBOM_Analyse = Nothing
        Static UGII_LOAD_OPTION_DPNE As String = Nothing

        If UGII_LOAD_OPTION_DPNE <> UGII_LOAD_OPTION_DPNE_p Then
            UGII_LOAD_OPTION_DPNE = UGII_LOAD_OPTION_DPNE_p
            This = New NxBOM_Analyse
        End If
        If This Is Nothing Then
            This = New NxBOM_Analyse
        End If
        Return This.Run(Part_DPNE_p, UGII_LOAD_OPTION_DPNE_p, NativeMetaDataRoot_DP_p, NativeBOM_DoReadFromCache_p, NativeBOM_DoWriteFile_p)
    End Function

    ''' <summary>
    ''' Lazily created instance kept apart from the one RunShared holds; creating it still replaces
    ''' the shared cache.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As NxBOM_Analyse
        Get
            Static This As NxBOM_Analyse = Nothing

            If This Is Nothing Then
                This = New NxBOM_Analyse()
            End If
            Return This
        End Get
    End Property

    ''' <summary>
    ''' Returns the top node for the part, or Nothing when the tool run fails or the BOM has no
    ''' levels. The cache is used only when reading from it is allowed and the exact path string is
    ''' already a key; otherwise the BOM is read fresh and the new tree is indexed again.
    ''' </summary>
    Public Overridable Function Run(Part_DPNE_p As String, UGII_LOAD_OPTION_DPNE_p As String, NativAltNxBOMFiles_DP_p As String, NativBOMReadFromCache_p As Boolean, NativNxBOMAnalyse_WriteFile_p As Boolean) As NxBOMNode_cls
        Dim NXBOM_Struc_fp As New VALSALOR.Tools.JF_ToolsFile.JF_FileProcessing_cls("")
        Dim NxBOMNodeCacheFile_FNE As String
        Dim NxBOM_Struc As NxBOM_cls
        Dim ParentNode_Top As NxBOMNode_cls

        NxBOMNodeCacheFile_FNE = VALSALOR.Tools.JF_ToolsFile.ParsePath_E_Replace(VALSALOR.Tools.JF_ToolsFile.ParsePath_NExtendAtEnd(Part_DPNE_p, "_Strc"), ".txt")

        ' And evaluates both sides here, unlike AndAlso, but both are cheap and have no side
        ' effects.
        If NativBOMReadFromCache_p And NxBOMNodeCache.ContainsKey(Part_DPNE_p) Then
            ParentNode_Top = NxBOMNodeCache(Part_DPNE_p)
        Else

            RunResult_r = NxBOMReadFromPart(Part_DPNE_p, UGII_LOAD_OPTION_DPNE_p, NXBOM_Struc_fp)

            If RunResult_r.ResultIsEverythingOk Then
                'and then analyze is
                'root , leftRight  --(tree , ListByLevelNo)-->Node --> Comps of Node 
                NxBOM_Struc = NxBOMStructureAnalyze(Part_DPNE_p, NXBOM_Struc_fp, NativAltNxBOMFiles_DP_p, NativNxBOMAnalyse_WriteFile_p)
                ' A result with LevelsN of 0, meaning no top nodes, is taken as a single part
                ' without an assembly structure.
                If NxBOM_Struc IsNot Nothing AndAlso NxBOM_Struc.LevelsN > 0 Then
                    ' Entries for every part in the new tree are dropped first, so that AddToDic,
                    ' which never overwrites, stores the freshly read nodes; entries for parts
                    ' outside this tree remain.
                    For Each element_Node In NxBOM_Struc.AllNodesFlat
                        NxBOMNodeCache.Remove(element_Node.Part.Name)
                    Next
                    AddToDic(NxBOM_Struc.Tree)
                    ' This lookup needs a node whose Part.Name equals the requested path exactly
                    ' as passed in; otherwise the dictionary throws KeyNotFoundException.
                    ParentNode_Top = NxBOMNodeCache(Part_DPNE_p)
                Else
                    'keine Baugruppe
                    ParentNode_Top = Nothing
                End If
            Else
                ParentNode_Top = Nothing
            End If
        End If

        Return ParentNode_Top
    End Function

    ''' <summary>
    ''' Walks the tree depth-first, adding a parent before its children.
    ''' </summary>
    Private Sub AddToDic(NxBOMNodes As ICollection(Of NxBOMNode_cls))
        For Each element_NxBOMNodes In NxBOMNodes
            ' Existing entries are not replaced here (Run drops the entries of the parts it read
            ' first). A part used at several places keeps its first occurrence in tree order.
            If Not NxBOMNodeCache.ContainsKey(element_NxBOMNodes.Part.Name) Then
                NxBOMNodeCache.Add(element_NxBOMNodes.Part.Name, element_NxBOMNodes)
            End If
            AddToDic(element_NxBOMNodes.ChildNodes)
        Next

    End Sub

    ''' <summary>
    ''' Starts ugpc.exe with -s1 -n, any -p search-path options and the quoted part path, and on
    ''' success stores its standard output in NxBOM_fp_r. The tool path, temp folder and search-path
    ''' options are set up only while UGPC is still Nothing and are then kept in Static locals, so a
    ''' different load-options file passed to a later call is not read here.
    ''' </summary>
    Private Function NxBOMReadFromPart(Part_DPNE As String, UGII_LOAD_OPTION_DPNE_p As String, ByRef NxBOM_fp_r As VALSALOR.Tools.JF_ToolsFile.JF_FileProcessing_cls) As VALSALOR.Tools.JF_Return_cls
        'reads BOM from NX
        Dim RunResult_r As New VALSALOR.Tools.JF_Return_cls
        Dim NxBOMString As String
        Static UGPC As String = Nothing
        Static LoadOptionSearchPath As String = Nothing
        Static UGII_TMP_DIR_TEMP As String = Nothing
        Dim fpLoadOpt As JF_ToolsFile.JF_FileProcessing_cls

        NxBOMString = ""
        If UGPC Is Nothing Then
            ' Searches for ugpc.exe in the NXBIN and UGII folders under the directory named by
            ' UGII_BASE_DIR.
            UGPC = VALSALOR.Tools.JF_ToolsFile.FileFindInPath("ugpc.exe", VALSALOR.Tools.JF_ToolsString.StringEnvironValuesGet("%UGII_BASE_DIR%\NXBIN;%UGII_BASE_DIR%\UGII"))
            ' When UGII_KEEP_SYSTEM_LOG is set, the tool's temp folder is redirected to a new
            ' folder whose name has a random number from 10000 to 89999. The variable is set on
            ' this process, and the tool started later inherits it, so its syslog files land where
            ' the run can find and delete them.
            If Environment.GetEnvironmentVariable("UGII_KEEP_SYSTEM_LOG") <> "" Then
                'tmp dir
                Dim rnd As New Random
                UGII_TMP_DIR_TEMP = Path.Combine(Path.GetTempPath, $"JobMgrTmp${rnd.Next(10000, 90000)}")
                If JF_ToolsFile.DirCreate(UGII_TMP_DIR_TEMP).ResultIsEverythingOk Then
                    Environment.SetEnvironmentVariable("UGII_TMP_DIR", UGII_TMP_DIR_TEMP)
                End If
            Else
                UGII_TMP_DIR_TEMP = ""
            End If
            If UGPC <> "" Then
                fpLoadOpt = New VALSALOR.Tools.JF_ToolsFile.JF_FileProcessing_cls(UGII_LOAD_OPTION_DPNE_p)
                If fpLoadOpt.FileDef.File_Exists Then
                    'lese eventually die Dateien in LoadOption
                    fpLoadOpt.FileReadAllText()
                    For Each element_line In fpLoadOpt.ListOfString_LinesWithOutEmpty_TextLines
                        Try
                            ' Only the first line that starts with LoadOptions_SearchPaths:, in
                            ' any case, is used, and the loop exits after it. Splitting on spaces
                            ' also yields the label token itself, which the Directory.Exists test
                            ' drops, and a path that contains spaces breaks into several tokens.
                            If element_line.ToUpper.StartsWith("LoadOptions_SearchPaths:".ToUpper) Then
                                Dim words As String() = element_line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                For Each SearchPath In words
                                    Dim SearchPath_Directory As String
                                    ' A path ending in ... is expanded one level down. Each direct
                                    ' subfolder is added only when FileFindFirstFileInSubDir
                                    ' returns a .prt file for it, and folders without parts are
                                    ' left out of the command line.
                                    If SearchPath.EndsWith("...") Then
                                        Dim directories As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
                                        'suche , ob Datei in 2 Ebene UnterPath
                                        SearchPath = SearchPath.TrimEnd(New Char() {"."c})
                                        Try
                                            directories = My.Computer.FileSystem.GetDirectories _
                                                (SearchPath)
                                            For Each element_dir In directories
                                                If JF_ToolsFile.FileFindFirstFileInSubDir(element_dir, "*.prt") <> "" Then
                                                    LoadOptionSearchPath &= $"-p""{element_dir}"" "
                                                End If
                                            Next
                                        Catch ex As Exception
                                            ' A folder that cannot be listed is skipped, like a missing one below.
                                        End Try
                                    Else
                                        ' ${NAME} tokens are rewritten to %NAME% and expanded from
                                        ' the environment, for example ${PARTS}\std becomes
                                        ' %PARTS%\std and then the value of PARTS followed by
                                        ' \std.
                                        If SearchPath.StartsWith("${") Then

                                            SearchPath = SearchPath.Replace(" ", "").Replace("${", "%").Replace("}", "%")
                                            SearchPath = VALSALOR.Tools.JF_ToolsString.StringEnvironValuesGet(SearchPath)
                                        End If
                                        ' The directory is added without a trailing separator, e.g.
                                        ' "C:\parts\" gives "C:\parts".
                                        SearchPath_Directory = SearchPath.TrimEnd("\"c, "/"c)
                                        If SearchPath_Directory <> "" AndAlso Directory.Exists(SearchPath_Directory) Then
                                            LoadOptionSearchPath &= $"-p""{SearchPath_Directory}"" "
                                        End If
                                    End If
                                Next
                                ' Each accepted folder was appended as -p"folder" plus a space;
                                ' the trailing space is removed once the line is processed.
                                LoadOptionSearchPath = LoadOptionSearchPath.TrimEnd()
                                Exit For
                            End If

                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If
        End If

        If UGPC = "" AndAlso Not File.Exists(UGPC) Then
            UGPC = ""
            RunResult_r.ErrMsg_enum = VALSALOR.Tools.JF_ErrHandler_cls.Appl_ErrMsg_Enum.NX_InstalatationErr
            RunResult_r.ErrMsg = "fnf ugpc.exe in %UGII_BASE_DIR%\NXBIN -or- %UGII_BASE_DIR%\UGII"
            Return RunResult_r
        End If

        ' With one search folder C:\lib and part C:\a\top.prt, the arguments read -s1 -n
        ' -p"C:\lib" "C:\a\top.prt".
        Dim args As String = $"-s1 -n {(If(LoadOptionSearchPath <> "", LoadOptionSearchPath, ""))} ""{Part_DPNE}"""

        Dim procStartInfo As New ProcessStartInfo(UGPC, args)

        procStartInfo.UseShellExecute = False
        procStartInfo.CreateNoWindow = True
        ' Output is read to the end before WaitForExit, so the tool cannot stall on a full output
        ' pipe while this side waits for it to exit.
        procStartInfo.RedirectStandardOutput = True

        Try
            Using proc As New System.Diagnostics.Process()
                proc.StartInfo = procStartInfo
                proc.Start()
                ' Get the output into a string
                NxBOMString = proc.StandardOutput.ReadToEnd
                ' Wait for the process to complete before your continue
                proc.WaitForExit()
                ' Codes 0 and 4 set no error message, so the output captured for a missing part is
                ' handled like a normal run; any other code is recorded in ErrMsg.
                Select Case proc.ExitCode
                    Case 0 'Everything went OK.
                    Case 4 'Part does not exist. Statistics file will be saved no files found and nothing found in message. inf" 
                    Case Else
                        RunResult_r.ErrMsg = $"ExitCode:{proc.ExitCode}." 'Runterladen der NXBOM Struktur
                End Select
            End Using
            If RunResult_r.ResultIsEverythingOk Then NxBOM_fp_r.ContentSetByString(NxBOMString)

            'check for system.logs
            If UGII_TMP_DIR_TEMP <> "" Then
                Dim UGII_KEEP_SYSTEM_LOG As String
                UGII_KEEP_SYSTEM_LOG = JF_ToolsFile.FileFindFirstFileInSubDir(UGII_TMP_DIR_TEMP, "ugpc*.syslog")
                If UGII_KEEP_SYSTEM_LOG <> "" Then
                    VALSALOR.Tools.JF_ToolsFile.FileDelete(UGII_KEEP_SYSTEM_LOG)
                End If
            End If

        Catch ex As Exception
            ' Failures while starting the tool, reading its output or handling files are returned
            ' in Ex instead of being thrown to Run.
            RunResult_r.Ex = ex
        End Try
        Return RunResult_r
    End Function

    ''' <summary>
    ''' Parses the captured text with NxBOMReader_cls and returns Nothing when the text has no
    ''' lines. When writing is asked for, the raw text is saved next to the part, or under the
    ''' alternative root, with _APStrc appended for an assembly or _SPStrc for a single part, and
    ''' the extension .txt. Missing folders are created first.
    ''' </summary>
    Public Function NxBOMStructureAnalyze(Part_DPNE_p As String, ByRef NXBOM_Struc_fp As VALSALOR.Tools.JF_ToolsFile.JF_FileProcessing_cls, AlternativeRootPathForNxBOMFiles As String, Optional AP_StrucFileWrite As Boolean = False) As NxBOM_cls
        Dim ResultCls As NxBOM_cls = Nothing
        Dim NxBOMCacheFile_FNE As String = ""
        Dim BOMReader As NxBOMReader_cls

        If Not String.IsNullOrEmpty(AlternativeRootPathForNxBOMFiles) Then
            Dim partName As String = VALSALOR.Tools.JF_ToolsFile.ParsePath_NE(Part_DPNE_p)
            Dim partTop As String = VALSALOR.Tools.JF_ToolsFile.ParsePath_PTop(Part_DPNE_p)
            Part_DPNE_p = Path.Combine(AlternativeRootPathForNxBOMFiles, partTop, partName)
        End If

        If NXBOM_Struc_fp.ListOfString.Count > 0 Then
            BOMReader = New NxBOMReader_cls(NXBOM_Struc_fp)
            ResultCls = BOMReader.ReadBOM()
            If ResultCls.LevelsN > 0 Then
                NxBOMCacheFile_FNE = VALSALOR.Tools.JF_ToolsFile.ParsePath_NExtendAtEnd(Part_DPNE_p, "_APStrc")
            Else
                NxBOMCacheFile_FNE = VALSALOR.Tools.JF_ToolsFile.ParsePath_NExtendAtEnd(Part_DPNE_p, "_SPStrc")
            End If
            NxBOMCacheFile_FNE = VALSALOR.Tools.JF_ToolsFile.ParsePath_E_Replace(NxBOMCacheFile_FNE, ".txt")
            If AP_StrucFileWrite Then
                Dim NxBOMCacheFile_DP As String
                NxBOMCacheFile_DP = VALSALOR.Tools.JF_ToolsFile.ParsePath_DP(NxBOMCacheFile_FNE)
                If Not System.IO.Directory.Exists(NxBOMCacheFile_DP) Then
                    System.IO.Directory.CreateDirectory(NxBOMCacheFile_DP)
                End If
                NXBOM_Struc_fp.FileWriteAllText(NxBOMCacheFile_FNE, False)
            End If
        End If

        Return ResultCls

    End Function

    ''' <summary>
    ''' Drops the last two tokens ("X" and the count) and joins the rest with one space: "
    ''' Teil_0722.prt X 2" gives "Teil_0722.prt". Fewer than three tokens give "".
    ''' </summary>
    Public Shared Function GetPart_DPNE(BOMLine_p As String) As String
        'erwartet eine Line als BOMs zB: "              Teil_0722.prt X 2"
        Dim BOMLineSplit As String() = BOMLine_p.Trim.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Result As String = ""
        For i As Integer = 0 To BOMLineSplit.Length - 3
            Result &= If(i > 0, " ", "") & BOMLineSplit(i)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' A line counts as a BOM entry when it contains .prt, a space, x and another space, in any
    ''' case, as in "Teil_0722.prt X 2".
    ''' </summary>
    Private Function BOMLineIsValid(BOMLine_p As String) As Boolean
        Dim Result As Boolean
        If BOMLine_p.ToLower.Contains(".prt x ") Then
            Result = True
        Else
            Result = False
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns the index of the first character that is not a space, which equals the number of
    ''' leading spaces: "   a.prt X 1" gives 3.
    ''' </summary>
    Public Shared Function GetAssemblyLevel(BOMLine_p As String) As Integer
        'count number of " " from Line-start to first Character
        'bsp : " "====> 1
        Dim i As Integer
        For i = 0 To BOMLine_p.Length
            If BOMLine_p.Chars(i) <> " " Then
                Return i
            End If
        Next
    End Function

    ''' <summary>
    ''' Takes the last space-separated token as the instance count and converts it with
    ''' CTypeTryDefault, using 0 as the default. Split keeps empty tokens here, so a trailing space
    ''' makes the last token empty.
    ''' </summary>
    Public Shared Function CompNInstances(BOMLine_p As String) As Integer
        Dim BOMLine_f As String() = BOMLine_p.Split(New Char() {" "c})
        Dim NumberFromBOMLine As String
        Dim Result As Integer = 0
        NumberFromBOMLine = BOMLine_f(BOMLine_f.Length - 1)
        Result = VALSALOR.Tools.JF_Tools.CTypeTryDefault(NumberFromBOMLine, 0)
        Return Result

    End Function
End Class

''' <summary>
''' One BOM line together with its child nodes; every count below is derived from this subtree, and
''' the node itself is not part of it.
''' </summary>
Public Class NxBOMNode_cls

    Public Sub New(part As NxBOMLine_cls)

        _Part = part

    End Sub

    Public ReadOnly Property Part() As NxBOMLine_cls
    Public Property ChildNodes() As ICollection(Of NxBOMNode_cls)
    Private treeSubNodes_lp As ICollection(Of NxBOMNode_cls)

    ''' <summary>
    ''' Built on first read: all descendants at any depth, sorted by their line number in the tool
    ''' output, which restores file order. ChildNodes must be an empty collection, not Nothing, on
    ''' leaves, and the list is not rebuilt if ChildNodes is replaced later.
    ''' </summary>
    Public ReadOnly Property AllSubNodesFlat() As ICollection(Of NxBOMNode_cls)
        Get
            If treeSubNodes_lp Is Nothing Then
                'find all children and all their children recursively
                Dim deeperSubNodes As IEnumerable(Of NxBOMNode_cls) = ChildNodes.SelectMany(Function(node) node.AllSubNodesFlat)
                treeSubNodes_lp = (From BOMNoteSub In ChildNodes.Concat(deeperSubNodes) Order By BOMNoteSub.Part.LineNumber).ToList
            End If
            Return treeSubNodes_lp
        End Get
    End Property

    ''' <summary>
    ''' Depth of the subtree in BOM levels, found as the deepest descendant's NestingLevel minus
    ''' this node's, and 0 for a leaf. A node at level 2 whose deepest descendant sits at level 5
    ''' gives 3.
    ''' </summary>
    Public ReadOnly Property LevelsN() As Integer
        Get
            'if BOM Contains Component
            Dim UnpackedTree As List(Of NxBOMNode_cls) = AllSubNodesFlat.ToList
            'get max of level from all subnodes
            If UnpackedTree.Any Then
                LevelsN = AllSubNodesFlat.Max(Function(node) node.Part.NestingLevel) - Part.NestingLevel
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property Lev1CompUniqueN() As Integer
        Get
            Return ChildNodes.Count
        End Get
    End Property

    ''' <summary>
    ''' Sums the Count of the direct children: children with counts 2 and 3 give 5, while
    ''' Lev1CompUniqueN gives 2.
    ''' </summary>
    Public ReadOnly Property Lev1CompN() As Integer
        Get
            Return ChildNodes.Sum(Function(cn) cn.Part.Count)
        End Get
    End Property

    Public ReadOnly Property CompsUniqueN() As Integer
        Get
            Return UniquePartList.Count
        End Get
    End Property

    Private UniquePartList_lp As ICollection(Of String)

    ''' <summary>
    ''' Distinct part names of all descendants, built once; a part used at several places is counted
    ''' once.
    ''' </summary>
    Public ReadOnly Property UniquePartList() As ICollection(Of String)
        Get
            If UniquePartList_lp Is Nothing Then
                UniquePartList_lp = (From BOMSubNode In AllSubNodesFlat _
                            Select BOMSubNode.Part.Name).Distinct.ToList
            End If
            Return UniquePartList_lp
        End Get
    End Property

    ''' <summary>
    ''' Number of component instances in the fully expanded structure below one instance of this
    ''' node.
    ''' </summary>
    Public ReadOnly Property CompsN() As Integer
        Get
            'in Imaginäre() Struktur
            Return ChildNodes.Sum(Function(cn) cn.CompNForParentNode)
        End Get
    End Property

    Private ReadOnly Property CompsNIncludingCurrentNode() As Integer
        Get
            'bez wie oft in Imaginäre() Struktur
            Return CompsN + 1
        End Get
    End Property

    ''' <summary>
    ''' Count times one plus the children's totals. A child A with Count 2 that holds B with Count 3
    ''' gives 3 for B and 2*(1+3)=8 for A, which is two A plus six B.
    ''' </summary>
    Private ReadOnly Property CompNForParentNode() As Integer
        Get
            Dim cn_Sum As Integer = ChildNodes.Sum(Function(cn) cn.CompNForParentNode)
            Return 1 * Part.Count + cn_Sum * Part.Count
        End Get
    End Property

    Public Overrides Function ToString() As String

        Return $"Part: {Part} (LevelsN={LevelsN}, Lev1CompN={Lev1CompN}, Lev1CompUniqueN={Lev1CompUniqueN}, CompsN={CompsN}, CompsUniqueN={CompsUniqueN})"
    End Function

End Class

''' <summary>
''' Parsed BOM whose Tree nodes are counted as level-one components, so every total here adds one
''' level or one instance for them.
''' </summary>
Public Class NxBOM_cls
    Public Property Tree As ICollection(Of NxBOMNode_cls)

    ''' <summary>
    ''' Top nodes and all their descendants, sorted by line number and built once; Run uses the list
    ''' to clear old cache entries.
    ''' </summary>
    Public ReadOnly Property AllNodesFlat As ICollection(Of NxBOMNode_cls)
        Get
            If allNodesFlat_lp Is Nothing Then
                allNodesFlat_lp = Tree _
                   .Concat(Tree.SelectMany(Function(n) n.AllSubNodesFlat)) _
                   .OrderBy(Function(n) n.Part.LineNumber) _
                   .ToList()
            End If
            Return allNodesFlat_lp
        End Get

    End Property
    Private allNodesFlat_lp As ICollection(Of NxBOMNode_cls)


    ''' <summary>
    ''' Top nodes count as one level, so a tree of leaves gives 1 and an empty tree gives 0.
    ''' </summary>
    Public ReadOnly Property LevelsN As Int32
        Get
            If Tree.Count > 0 Then
                Return Tree.Max(Function(n) n.LevelsN) + 1
            Else
                LevelsN = 0
            End If
        End Get
    End Property

    Public ReadOnly Property Lev1CompUniqueN() As Int32
        Get
            Return Tree.Count
        End Get
    End Property

    Public ReadOnly Property Lev1CompN() As Int32
        Get
            Return Tree.Sum(Function(n) n.Part.Count)
        End Get
    End Property

    Public ReadOnly Property CompsUniqueN() As Int32
        Get
            ' Adds each top node to its own distinct descendant count; a part found under two
            ' different top nodes is counted under each of them.
            Return Tree.Sum(Function(n) n.CompsUniqueN + 1)
        End Get
    End Property

    Public ReadOnly Property CompsN() As Int32
        Get
            ' Each top node's expanded subtree plus the node itself, times its Count: a top node
            ' with Count 2 and CompsN 3 adds (3+1)*2=8.
            Return Tree.Sum(Function(n) (n.CompsN + 1) * n.Part.Count)
        End Get
    End Property


End Class
