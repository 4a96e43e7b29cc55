' Stand-in for NX's part rename program (the ProgExec that 002's NxNativeRenamePrt_cls starts):
' NX is not on this machine, so the "parts" are the text files of the ugpc stand-in
' (stubs/ugpc/Program.vb: one component file name per line, # starts a comment line).
'
' Command line, as NxNativeRenamePrt_cls builds it (each path and name in double quotes):
'   NxRenamePrt <part> -o <newPart>
'       writes the part under its new name: the lines of <part> are copied to <newPart>;
'   NxRenamePrt <part> -o <newPart> -change_name <old> <new>
'       the same, and each component line whose file name is <old> (ignoring case) gets <new>
'       as its file name, keeping a folder written before it. <newPart> may be <part> itself.
' A part without a line for <old> is written unchanged, with a note on stdout: 002 asks for
' every assembly found at any depth below the part, not only its direct components.
' Exit code 0 on success; 1 with a message on stderr on failure.

Imports System.IO

Module Program
    Function Main(args As String()) As Integer
        Dim inPart As String = Nothing
        Dim outPart As String = Nothing
        Dim oldName As String = Nothing
        Dim newName As String = Nothing
        Dim i As Integer = 0
        While i < args.Length
            If args(i) = "-o" AndAlso i + 1 < args.Length Then
                outPart = args(i + 1)
                i += 2
            ElseIf args(i) = "-change_name" AndAlso i + 2 < args.Length Then
                oldName = args(i + 1)
                newName = args(i + 2)
                i += 3
            ElseIf inPart Is Nothing AndAlso Not args(i).StartsWith("-") Then
                inPart = args(i)
                i += 1
            Else
                Console.Error.WriteLine("NxRenamePrt: unexpected argument: " & args(i))
                Return 1
            End If
        End While
        If inPart Is Nothing OrElse outPart Is Nothing Then
            Console.Error.WriteLine("usage: NxRenamePrt <part> -o <newPart> [-change_name <old> <new>]")
            Return 1
        End If
        If Not File.Exists(inPart) Then
            Console.Error.WriteLine("NxRenamePrt: part not found: " & inPart)
            Return 1
        End If

        Try
            Dim lines = File.ReadAllLines(inPart)
            If oldName IsNot Nothing Then
                Dim changed As Boolean = False
                For n As Integer = 0 To lines.Length - 1
                    Dim comp = lines(n).Trim()
                    If comp = "" OrElse comp.StartsWith("#") Then Continue For
                    If String.Equals(Path.GetFileName(comp), oldName, StringComparison.OrdinalIgnoreCase) Then
                        lines(n) = Path.Combine(Path.GetDirectoryName(comp), newName)
                        changed = True
                    End If
                Next
                If Not changed Then
                    Console.WriteLine("NxRenamePrt: no component " & oldName & " in " & inPart)
                End If
            End If
            File.WriteAllLines(outPart, lines)
        Catch ex As Exception
            Console.Error.WriteLine("NxRenamePrt: " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
