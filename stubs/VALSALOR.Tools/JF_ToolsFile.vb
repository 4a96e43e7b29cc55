' Stand-in for the maker's library VALSALOR.Tools (JF_ToolsFile): written from 002's callers.
' Path parsers accept "\" and "/" as separators (the code uses Windows paths, run under Mono).

Imports System.IO
Imports System.Linq

Namespace VALSALOR.Tools

    Public Module JF_ToolsFile

        Public Enum DateTimeFormat2_enum
            DateTimeString
            DateString
        End Enum

        Private ReadOnly PathSeparators As Char() = {"\"c, "/"c}

        Private Function LastSeparatorIndex(path As String) As Integer
            If path Is Nothing Then Return -1
            Return path.LastIndexOfAny(PathSeparators)
        End Function

#Region "ParsePath"

        ''' <summary>
        ''' File name with extension: "C:\a\b.prt" gives "b.prt".
        ''' </summary>
        Public Function ParsePath_NE(path As String) As String
            If path Is Nothing Then Return ""
            Return path.Substring(LastSeparatorIndex(path) + 1)
        End Function

        ''' <summary>
        ''' File name without extension: "C:\a\b.prt" gives "b".
        ''' </summary>
        Public Function ParsePath_N(path As String) As String
            Dim ne = ParsePath_NE(path)
            Dim dot = ne.LastIndexOf("."c)
            If dot < 0 Then Return ne
            Return ne.Substring(0, dot)
        End Function

        ''' <summary>
        ''' Extension with its dot: "C:\a\b.prt" gives ".prt"; no extension gives "".
        ''' </summary>
        Public Function ParsePath_E(path As String) As String
            Dim ne = ParsePath_NE(path)
            Dim dot = ne.LastIndexOf("."c)
            If dot < 0 Then Return ""
            Return ne.Substring(dot)
        End Function

        ''' <summary>
        ''' Directory part without the trailing separator: "C:\a\b.prt" gives "C:\a". A root keeps
        ''' its separator ("C:\b.prt" gives "C:\"); a bare name gives "".
        ''' </summary>
        Public Function ParsePath_DP(path As String) As String
            Dim idx = LastSeparatorIndex(path)
            If idx < 0 Then Return ""
            If idx = 0 Then Return path.Substring(0, 1)
            If idx = 2 AndAlso path(1) = ":"c Then Return path.Substring(0, 3)
            Return path.Substring(0, idx)
        End Function

        ''' <summary>
        ''' Name of the folder that holds the file: "C:\a\b\c.prt" gives "b".
        ''' </summary>
        Public Function ParsePath_PTop(path As String) As String
            Dim dp = ParsePath_DP(path).TrimEnd(PathSeparators)
            If dp.EndsWith(":") Then Return ""
            Return ParsePath_NE(dp)
        End Function

        ''' <summary>
        ''' The path with its extension replaced: ("C:\a\b.prt", ".txt") gives "C:\a\b.txt".
        ''' </summary>
        Public Function ParsePath_E_Replace(path As String, newExt As String) As String
            If path Is Nothing Then path = ""
            Dim ext = ParsePath_E(path)
            Return path.Substring(0, path.Length - ext.Length) & newExt
        End Function

        ''' <summary>
        ''' Appends the suffix to the file name, keeping folder and extension:
        ''' ("C:\a\b.prt", "_Strc") gives "C:\a\b_Strc.prt".
        ''' </summary>
        Public Function ParsePath_NExtendAtEnd(path As String, suffix As String) As String
            If path Is Nothing Then path = ""
            Dim ext = ParsePath_E(path)
            Return path.Substring(0, path.Length - ext.Length) & suffix & ext
        End Function

        ''' <summary>
        ''' File name with the given tail cut from the end of its name (ignoring case), extension
        ''' kept: ("C:\a\b_asm.prt", "_asm") gives "b.prt". NxNativeRenamePrt_cls joins it to the
        ''' folder as the renamed part's DPNE and passes its NE to -change_name.
        ''' </summary>
        Public Function Parse_N_StrRemoveFromEnd(path As String, tail As String) As String
            Dim n = ParsePath_N(path)
            If Not String.IsNullOrEmpty(tail) AndAlso n.EndsWith(tail, StringComparison.OrdinalIgnoreCase) Then
                n = n.Substring(0, n.Length - tail.Length)
            End If
            Return n & ParsePath_E(path)
        End Function

#End Region

#Region "Files and folders"

        ''' <summary>
        ''' Full path of the first folder in the ";"-separated list that holds the file, or "".
        ''' </summary>
        Public Function FileFindInPath(fileName As String, dirs As String) As String
            If String.IsNullOrEmpty(fileName) OrElse String.IsNullOrEmpty(dirs) Then Return ""
            For Each folder In dirs.Split(";"c)
                folder = folder.Trim()
                If folder = "" Then Continue For
                Try
                    Dim candidate = Path.Combine(folder, fileName)
                    If File.Exists(candidate) Then Return candidate
                Catch ex As ArgumentException
                    ' a folder entry with invalid characters is skipped
                End Try
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Full path of the first file matching the name or mask, searching the folder first and
        ''' then (with SearchAllSubDirectories) its subfolders in name order. "" when none is found.
        ''' </summary>
        Public Function FileFindFirstFileInSubDir(dir As String, nameOrMask As String, Optional searchOption As FileIO.SearchOption = FileIO.SearchOption.SearchAllSubDirectories) As String
            If String.IsNullOrEmpty(dir) OrElse String.IsNullOrEmpty(nameOrMask) Then Return ""
            If Not Directory.Exists(dir) Then Return ""
            Try
                Dim first = Directory.GetFiles(dir, nameOrMask, IO.SearchOption.TopDirectoryOnly).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).FirstOrDefault()
                If first IsNot Nothing Then Return first
            Catch ex As Exception
                Return ""
            End Try
            If searchOption = FileIO.SearchOption.SearchAllSubDirectories Then
                Dim subDirs As String()
                Try
                    subDirs = Directory.GetDirectories(dir)
                Catch ex As Exception
                    Return ""
                End Try
                For Each subDir In subDirs.OrderBy(Function(d) d, StringComparer.OrdinalIgnoreCase)
                    Dim found = FileFindFirstFileInSubDir(subDir, nameOrMask, searchOption)
                    If found <> "" Then Return found
                Next
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Replaces characters not allowed in Windows file names (&lt;&gt;:"/\|?* and control
        ''' characters) with replacement, except those listed in charsNotToReplace.
        ''' </summary>
        Public Function FileNameRemoveForbiddenChars(name As String, replacement As String, Optional charsNotToReplace As Char() = Nothing) As String
            If name Is Nothing Then Return Nothing
            Dim forbidden As Char() = {"<"c, ">"c, ":"c, """"c, "/"c, "\"c, "|"c, "?"c, "*"c}
            Dim sb As New System.Text.StringBuilder(name.Length)
            For Each c In name
                Dim isForbidden = AscW(c) < 32 OrElse forbidden.Contains(c)
                If isForbidden AndAlso (charsNotToReplace Is Nothing OrElse Not charsNotToReplace.Contains(c)) Then
                    sb.Append(replacement)
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        End Function

        Public Function DirCreate(dir As String) As JF_Return_cls
            Dim result As New JF_Return_cls
            Try
                Directory.CreateDirectory(dir)
                result.ResultBol = True
            Catch ex As Exception
                result.Ex = ex
                result.ErrMsg = $"create folder failed:{dir}"
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Deletes the file; True when no file is left at that path afterwards.
        ''' </summary>
        Public Function FileDelete(path As String) As Boolean
            Try
                If File.Exists(path) Then File.Delete(path)
                Return Not File.Exists(path)
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Date text. style 1: "yyyy-MM-dd" (sortable), style 2: "dd.MM.yyyy"; DateTimeString adds
        ''' "HH:mm:ss". Nothing gives "".
        ''' </summary>
        Public Function DateTimeFormat(d As Date?, Optional format As DateTimeFormat2_enum = DateTimeFormat2_enum.DateTimeString, Optional style As Integer = 1) As String
            If Not d.HasValue Then Return ""
            Dim datePart = If(style = 2, "dd.MM.yyyy", "yyyy-MM-dd")
            If format = DateTimeFormat2_enum.DateString Then
                Return d.Value.ToString(datePart, Globalization.CultureInfo.InvariantCulture)
            End If
            Return d.Value.ToString(datePart & " HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A text file held as a list of lines.
        ''' </summary>
        Public Class JF_FileProcessing_cls

            Public Class FileDef_cls
                Public Property File_DPNE As String
                Public ReadOnly Property File_Exists As Boolean
                    Get
                        Return Not String.IsNullOrEmpty(File_DPNE) AndAlso File.Exists(File_DPNE)
                    End Get
                End Property
            End Class

            Public Property FileDef As New FileDef_cls
            Public Property ListOfString As New List(Of String)

            ''' <summary>
            ''' "" gives an empty in-memory buffer without a file.
            ''' </summary>
            Public Sub New(file_DPNE As String)
                FileDef.File_DPNE = file_DPNE
            End Sub

            ''' <summary>
            ''' Loads the file's lines into ListOfString; a missing file throws.
            ''' </summary>
            Public Sub FileReadAllText()
                ListOfString = New List(Of String)(File.ReadAllLines(FileDef.File_DPNE))
            End Sub

            ''' <summary>
            ''' Replaces the lines with those of text (CrLf or Lf); "" gives no lines.
            ''' </summary>
            Public Sub ContentSetByString(text As String)
                ListOfString = New List(Of String)
                If String.IsNullOrEmpty(text) Then Exit Sub
                ListOfString.AddRange(text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf))
                ' a final line break does not start another line
                If ListOfString(ListOfString.Count - 1) = "" Then ListOfString.RemoveAt(ListOfString.Count - 1)
            End Sub

            Public Sub ListOfString_AddString(line As String)
                ListOfString.Add(line)
            End Sub

            ''' <summary>
            ''' Lines that are not blank, unchanged (indentation kept).
            ''' </summary>
            Public ReadOnly Property ListOfString_LinesWithOutEmpty_TextLines As IEnumerable(Of String)
                Get
                    Return ListOfString.Where(Function(l) l IsNot Nothing AndAlso l.Trim() <> "").ToList()
                End Get
            End Property

            ''' <summary>
            ''' Lines that are neither blank nor comments (starting with "#" or "//" after leading
            ''' blanks), unchanged.
            ''' </summary>
            Public ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOut_TextLines As IEnumerable(Of String)
                Get
                    Return ListOfString_LinesWithOutEmpty_TextLines.Where(Function(l)
                                                                               Dim t = l.TrimStart()
                                                                               Return Not (t.StartsWith("#") OrElse t.StartsWith("//"))
                                                                           End Function).ToList()
                End Get
            End Property

            ''' <summary>
            ''' Writes the lines (CrLf-separated) to the file. A failure is returned, not thrown.
            ''' </summary>
            Public Function FileWriteAllText(file_DPNE As String, append As Boolean) As JF_Return_cls
                Dim result As New JF_Return_cls
                Try
                    Dim text = String.Join(vbCrLf, ListOfString)
                    If ListOfString.Count > 0 Then text &= vbCrLf
                    If append Then
                        File.AppendAllText(file_DPNE, text)
                    Else
                        File.WriteAllText(file_DPNE, text)
                    End If
                    result.ResultBol = True
                Catch ex As Exception
                    result.Ex = ex
                    result.ErrMsg = $"write file failed:{file_DPNE}"
                End Try
                Return result
            End Function

        End Class

    End Module

End Namespace
