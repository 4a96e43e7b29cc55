' Builds one aligned print line from a label and a value. The label is padded with dots to a fixed
' column width and the value follows it. A StringBuilder value is split into its lines, and each
' later line is indented to the same column so it lines up under the first.
Option Compare Text

Imports System.Text
Imports VALSALOR.Tools

Namespace MyAppl_Standards

    Public Class PrintObject
        ''' <summary>
        ''' Width of the label column; also the number of spaces that indent each continuation line
        ''' of a multi-line value.
        ''' </summary>
        Public Const DescWith = 34

        Public Shared Function ObjectText(ObjectDescription_p As String, ObjectValue_p As Object) As String
            Dim ObjectValueStr = ""

            If ObjectValue_p Is Nothing Then
                ' Nothing is replaced by an empty string so that the GetType call below never runs
                ' on a null reference.
                ObjectValue_p = ""
            End If

            If ObjectValue_p.GetType Is GetType(StringBuilder) Then

                ' Print multiple lines of stringbuilder
                Dim FirstLine = True
                ' RemoveEmptyEntries drops empty lines, and both CrLf and bare Lf endings count as
                ' line breaks.
                For Each ObjectValueLine In JF_Tools.CTypeTryDefault(Of String)(ObjectValue_p.ToString, "").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    If FirstLine Then
                        If ObjectValueLine = "" Then
                            ObjectValueStr = JF_Tools.CTypeTryDefault(Of String)(ObjectValue_p.ToString, "")
                        Else
                            ObjectValueStr = ObjectValueLine
                        End If
                    Else
                        ' Lines that hold only whitespace are skipped. For example, "a" CrLf "  "
                        ' CrLf "b" prints as "a", then a new line of 34 spaces followed by "b".
                        If ObjectValueLine.Trim <> "" Then
                            ObjectValueStr = ObjectValueStr & vbCrLf & StrDup(DescWith, " "c) & ObjectValueLine
                        Else
                            ' print no empty line
                        End If

                    End If

                    FirstLine = False
                Next
            Else
                ' Values that are not a StringBuilder are printed as a single ToString result
                ' passed through the trailing-blank/CrLf helper.
                ObjectValueStr = JF_Tools.CTypeTryDefault(Of String)(JF_ToolsString.StringTrimEndBlankCrLf(ObjectValue_p.ToString), "")
            End If

            Return JF_ToolsString.StringPadRight(ObjectDescription_p, DescWith, ".", ": ", "~"c) & ObjectValueStr
        End Function


    End Class


End Namespace
