' Converts every *_asm.prt assembly in the top level of a folder with the external program
' ProgExec, then repoints references between the converted assemblies. The first pass runs
' NxBOM_Analyse for each assembly. The second reads each assembly's _APStrc.txt listing, stores
' the lines that name _asm.prt files in AllRenamedParts under the assembly path, runs ProgExec to
' write the output file, and deletes the source once that file exists. The third pass runs
' ProgExec with -change_name wherever one listed assembly names another. Option Compare Text makes
' the = and <> string tests case-insensitive.
Option Compare Text

#Region "Imports"

Imports VALSALOR.ApplLib
Imports VALSALOR.Tools
Imports VALSALOR.Tools.JF_ToolsString
Imports System.Text.RegularExpressions

#End Region

Public Class NxNativeRenamePrt_cls
    ''' <summary>
    ''' Shared, yet reset by every constructor and every run. Keys are assembly paths; values are
    ''' the assembly names found in that assembly's structure listing.
    ''' </summary>
    Private Shared AllRenamedParts As Dictionary(Of String, List(Of String))

    Public Sub New()
        AllRenamedParts = New Dictionary(Of String, List(Of String))
    End Sub

    ''' <summary>
    ''' The Static instance lives for the process; each run starts with an empty
    ''' AllRenamedParts.
    ''' </summary>
    Public Shared Function RunShared(Path_DP_p As String, ProgExec As String) As JF_Return_cls
        Static NxNativeRenamePrt_bo As NxNativeRenamePrt_cls = Nothing
        If NxNativeRenamePrt_bo Is Nothing Then
            NxNativeRenamePrt_bo = New NxNativeRenamePrt_cls
        End If
        Return NxNativeRenamePrt_bo.run(Path_DP_p, ProgExec)
    End Function

    Public Function run(Path_DP_p As String, ProgExec As String) As JF_Return_cls
        ReturnV = New JF_Return_cls
        ' The dictionary is cleared on each run because the loop below uses Dictionary.Add, which
        ' throws on a key already present. Without this, the shared instance from RunShared would
        ' fail on a second run over the same folder.
        AllRenamedParts.Clear()
        Dim filePrt_fp As New JF_FileProcessing_cls("")
        Dim allfiles_coll = IO.Directory.EnumerateFiles(Path_DP_p, "*.prt", IO.SearchOption.AllDirectories)
        Dim rg_afterRename = New Regex("_af$", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Dim prtAfterRename_coll = allfiles_coll.Where(Function(prtFile) prtFile.EndsWith("_asm.prt", StringComparison.InvariantCultureIgnoreCase) OrElse rg_afterRename.IsMatch(prtFile))
        ' With no SearchOption given, GetFiles searches only the top directory.
        Dim asmPrtFiles As String() = IO.Directory.GetFiles(Path_DP_p, "*_asm.prt")
        For Each asmPrtFile As String In asmPrtFiles
            filePrt_fp.ListOfString_AddString("create structure for:" & asmPrtFile)

            ' All analyses finish before the second loop starts, so none of them runs after a
            ' source assembly has been deleted.
            NxBOM_Analyse.RunShared(asmPrtFile, "", "", False, True)

        Next


        For Each asmPrtFile As String In asmPrtFiles
            ' The listing is looked for beside the assembly, named as ParsePath_N of its path plus
            ' "_APStrc.txt".
            Dim STRU_N As String = ParsePath_N(asmPrtFile) & "_APStrc.txt"
            Dim STRU_DPNE As String = IO.Path.Combine(ParsePath_DP(asmPrtFile), STRU_N)
            Dim FileReader_fp = New JF_FileProcessing_cls(STRU_DPNE)
            FileReader_fp.FileReadAllText()
            filePrt_fp.ListOfString_AddString(String.Format("struct_DPNE= {0}", STRU_DPNE))
            'alle enthaltene Drawings
            Dim AllPrts_coll = New List(Of String)
            For Each line As String In FileReader_fp.ListOfString
                ' Case-insensitive. The whitespace fields before the last two ("x" and the count)
                ' are joined back into the name, so a name with spaces stays whole.
                If line.ToLower.Contains("_asm.prt") Then
                    Dim arrOfLine = line.Split()
                    ' For example, "  sub_asm.prt x 2" splits into "", "", "sub_asm.prt", "x",
                    ' "2", and the first three joined and trimmed give "sub_asm.prt". A matching
                    ' line with a single field gives a count of -1, so String.Join throws outside
                    ' any Try.
                    Dim lineFullnameWithoutExtension As String = String.Join(" ", arrOfLine, 0, arrOfLine.Length - 2).Trim()
                    filePrt_fp.ListOfString_AddString(String.Format("füge der datei {0} folgende line: {1}", asmPrtFile, lineFullnameWithoutExtension))
                    AllPrts_coll.Add(lineFullnameWithoutExtension)
                End If
            Next
            Dim STRU_DP_N As String = Parse_N_StrRemoveFromEnd(asmPrtFile, "_asm")
            Dim STRU_DP_DPNE As String = IO.Path.Combine(ParsePath_DP(asmPrtFile), STRU_DP_N)
            Dim renameResult As JF_Return_cls = ReturnV
            Dim FileName As String
            Dim arguments As String
            FileName = ProgExec
            ' Both paths are quoted so that spaces survive. The output is STRU_DP_DPNE, in the
            ' same folder as the assembly.
            arguments = String.Format("""{0}"" -o ""{1}""", asmPrtFile, STRU_DP_DPNE)
            filePrt_fp.ListOfString_AddString(String.Format("arg: {0}", arguments))
            Dim pinfo As New ProcessStartInfo(FileName, arguments)
            pinfo.UseShellExecute = False
            pinfo.CreateNoWindow = False
            pinfo.RedirectStandardOutput = True
            Try
                Using p = New Process()
                    p.StartInfo = pinfo
                    p.Start()
                    ' Standard output is read to the end before WaitForExit, because waiting first
                    ' could block forever once the child process fills the redirected pipe.
                    Dim output As String = p.StandardOutput.ReadToEnd()
                    p.WaitForExit()
                    Dim exitCode As Int32 = p.ExitCode
                    If exitCode <> 0 Then
                        renameResult.ErrMsg = String.Format("ExitCode:{0}.", p.ExitCode)
                    End If
                    ' The entry is added whatever the exit code.
                    AllRenamedParts.Add(asmPrtFile, AllPrts_coll)
                    ' The source is removed only when the output file exists, so a conversion that
                    ' produced nothing leaves the original in place.
                    If IO.File.Exists(STRU_DP_DPNE) Then
                        IO.File.Delete(asmPrtFile)
                    End If
                    filePrt_fp.ListOfString_AddString(asmPrtFile & " wurde umbenannt")
                End Using
            Catch ex As Exception
                ' If Start throws, the Add above never runs, so this assembly takes no part in the
                ' reference pass below.
                renameResult.Ex = ex
            End Try
        Next

        'Nun die alle Separte Datein rename
        For Each renamedPart As String In AllRenamedParts.Keys
            Dim STRU_DP_N As String = Parse_N_StrRemoveFromEnd(renamedPart, "_asm")
            Dim STRU_DP_DPNE As String = IO.Path.Combine(ParsePath_DP(renamedPart), STRU_DP_N)
            For Each renamedPart2RenFrom As String In AllRenamedParts.Keys
                If renamedPart <> renamedPart2RenFrom Then
                    Dim STRU_DP_N2 As String = Parse_N_StrRemoveFromEnd(renamedPart2RenFrom, "_asm")
                    Dim STRU_DP_DPNE2 As String = IO.Path.Combine(ParsePath_DP(renamedPart2RenFrom), STRU_DP_N2)
                    For Each containedPartName As String In AllRenamedParts(renamedPart2RenFrom)
                        If containedPartName = renamedPart Then
                            Dim changeNameResult As JF_Return_cls = ReturnV
                            Dim FileName As String
                            Dim arguments As String
                            FileName = ProgExec
                            ' Input and output are the same converted file, so the change is made
                            ' in that file in place.
                            arguments = String.Format("""{0}"" -o ""{1}""", STRU_DP_DPNE2, STRU_DP_DPNE2)

                            'append the argumen4t for renaming----------
                            arguments = arguments & String.Format(" -change_name ""{0}"" ""{1}""", ParsePath_NE(renamedPart), ParsePath_NE(STRU_DP_DPNE))

                            filePrt_fp.ListOfString_AddString(String.Format("arg: {0}", arguments))
                            Dim pinfo2 As New ProcessStartInfo(FileName, arguments)
                            pinfo2.UseShellExecute = False
                            pinfo2.CreateNoWindow = False
                            pinfo2.RedirectStandardOutput = True
                            Try
                                Using p = New Process()
                                    p.StartInfo = pinfo2
                                    p.Start()
                                    Dim output As String = p.StandardOutput.ReadToEnd()
                                    p.WaitForExit()
                                    Dim exitCode As Int32 = p.ExitCode
                                    If exitCode <> 0 Then
                                        changeNameResult.ErrMsg = String.Format("ExitCode:{0}.", p.ExitCode)
                                    End If
                                    filePrt_fp.ListOfString_AddString(String.Format("key1New: {0} changename: {1} to {2} ResCode: {3}", ParsePath_N(STRU_DP_DPNE2),
                                                                                    ParsePath_N(renamedPart), ParsePath_N(STRU_DP_DPNE), p.ExitCode))
                                End Using
                            Catch ex As Exception
                                changeNameResult.Ex = ex
                            End Try
                        End If
                    Next
                End If
            Next
        Next
        ' The log is written only once, after all passes, so an exception that escapes earlier
        ' leaves no log file.
        filePrt_fp.FileWriteAllText("V:\CustomersDataL\Customer.Example\ExcangeFolder\90-ConvertedToNx-renametest\logile.txt", False)

        Return ReturnV

    End Function

    ''' <summary>
    ''' A new object is assigned at the start of each run and returned at its end.
    ''' </summary>
    Private ReturnV As JF_Return_cls
End Class
