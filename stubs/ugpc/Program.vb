' Stand-in for NX's ugpc (part structure lister): NX is not on this machine, so this program
' reads small text files in place of NX parts and prints their structure the way 002's
' NxBOMReader_cls / NxBOMLine_cls read ugpc's output (002's NxBOM_cls starts it).
'
' Part file format (plain text, e.g. top_asm.prt):
'   - one component per line: its file name (e.g. bolt.prt) or a path to it;
'   - leading and trailing blanks are trimmed; blank lines and lines starting with # are ignored;
'   - the same line written n times under one part is n instances of that component;
'   - a part with no component lines is a single piece part.
' A component is looked for in the folder of the part that lists it, then in the folder of the
' top part, then in the -p folders in their order. A component that is not found, or that is
' one of its own parents (a cycle), is printed as a leaf.
'
' Command line: ugpc [-s<n>] [-n] [-p"folder"]... "part"...
'   -s<n>, -n and any other option are accepted and ignored (the whole structure is listed,
'   with counts); -p<folder> or -p <folder> adds a search folder.
'
' Output for each part given: one line per part,
'   <one space per level><name> x <count>
' The top part comes first, at level 0 with count 1, named exactly as given. A component found
' is named by the path it was found at (search folder combined with the line), one not found by
' its line. Identical component lines under one parent give one line with their count, in the
' order they first appear. One space per level because 002 takes the number of leading blanks
' as the level (NxBOMLine_cls.NestingLevel, NxBOMNode_cls.LevelsN). The structure of a
' component is repeated wherever it is used. E.g.
'   /parts/top_asm.prt x 1
'    /parts/sub_asm.prt x 2
'     /parts/bolt.prt x 3
'    /parts/plate.prt x 1
' Exit code: 0; 4 when a given part does not exist (what 002 takes for NX's "part does not
' exist"); 1 on other errors (message on stderr).

Imports System.IO

Module Program
    Private ReadOnly SearchFolders As New List(Of String)

    Function Main(args As String()) As Integer
        Dim parts As New List(Of String)
        Dim i As Integer = 0
        While i < args.Length
            Dim arg = args(i)
            If arg = "-p" AndAlso i + 1 < args.Length Then
                i += 1
                SearchFolders.Add(args(i))
            ElseIf arg.StartsWith("-p") Then
                SearchFolders.Add(arg.Substring(2))
            ElseIf Not arg.StartsWith("-") Then
                parts.Add(arg)
            End If
            i += 1
        End While
        If parts.Count = 0 Then
            Console.Error.WriteLine("usage: ugpc [-s<n>] [-n] [-p<folder>]... <part>...")
            Return 1
        End If

        Dim exitCode As Integer = 0
        Try
            For Each part In parts
                If File.Exists(part) Then
                    PrintPart(part, part, 1, 0, Path.GetDirectoryName(part), New List(Of String))
                Else
                    Console.Error.WriteLine("ugpc: part not found: " & part)
                    exitCode = 4
                End If
            Next
        Catch ex As Exception
            Console.Error.WriteLine("ugpc: " & ex.Message)
            Return 1
        End Try
        Return exitCode
    End Function

    ' Prints the line of a part and, when its file is known, the lines of its components one
    ' level deeper. parents holds the files of the parts above, to stop at a cycle.
    Sub PrintPart(name As String, partFile As String, count As Integer, level As Integer, topFolder As String, parents As List(Of String))
        Console.WriteLine(New String(" "c, level) & name & " x " & count)
        If partFile Is Nothing OrElse parents.Contains(partFile) Then Return

        Dim comps As New List(Of String)
        Dim counts As New Dictionary(Of String, Integer)
        For Each line In File.ReadAllLines(partFile)
            Dim comp = line.Trim()
            If comp = "" OrElse comp.StartsWith("#") Then Continue For
            If counts.ContainsKey(comp) Then
                counts(comp) += 1
            Else
                comps.Add(comp)
                counts(comp) = 1
            End If
        Next

        parents.Add(partFile)
        For Each comp In comps
            Dim found = FindComponent(comp, Path.GetDirectoryName(partFile), topFolder)
            PrintPart(If(found, comp), found, counts(comp), level + 1, topFolder, parents)
        Next
        parents.RemoveAt(parents.Count - 1)
    End Sub

    ' Path of the component's file, or Nothing when it is in none of the folders.
    Function FindComponent(comp As String, partFolder As String, topFolder As String) As String
        Dim folders As New List(Of String) From {partFolder, topFolder}
        folders.AddRange(SearchFolders)
        For Each folder In folders
            Dim candidate = Path.Combine(folder, comp)
            If File.Exists(candidate) Then Return candidate
        Next
        Return Nothing
    End Function
End Module
