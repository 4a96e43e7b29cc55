' Stand-in for the maker's library VALSALOR.Tools (JF_ToolsString): written from 002's callers.

Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace VALSALOR.Tools

    Public Module JF_ToolsString

        ''' <summary>
        ''' Replaces each %VAR% with the value of the environment variable VAR (name matched
        ''' ignoring case); unknown variables are left as they are. %UserName% and %ComputerName%
        ''' fall back to the user and machine name where the environment lacks them.
        ''' </summary>
        Public Function StringEnvironValuesGet(s As String) As String
            If String.IsNullOrEmpty(s) Then Return s
            Return Regex.Replace(s, "%([^%\r\n]+)%",
                                 Function(m As Match)
                                     Dim name = m.Groups(1).Value
                                     Dim value = Environment.GetEnvironmentVariable(name)
                                     If value Is Nothing Then
                                         For Each entry As DictionaryEntry In Environment.GetEnvironmentVariables()
                                             If String.Equals(CStr(entry.Key), name, StringComparison.OrdinalIgnoreCase) Then
                                                 value = CStr(entry.Value)
                                                 Exit For
                                             End If
                                         Next
                                     End If
                                     ' Windows always sets these two; elsewhere they come from the runtime.
                                     If value Is Nothing AndAlso String.Equals(name, "UserName", StringComparison.OrdinalIgnoreCase) Then value = Environment.UserName
                                     If value Is Nothing AndAlso String.Equals(name, "ComputerName", StringComparison.OrdinalIgnoreCase) Then value = Environment.MachineName
                                     Return If(value, m.Value)
                                 End Function)
        End Function

        ''' <summary>
        ''' Value of key (e.g. "PN=") in a "PN=… PRN=… AN=…" string: the key must start the text or
        ''' follow a non-word character; the value runs up to the next " NAME=" or the line end.
        ''' Not found gives "".
        ''' </summary>
        Public Function StringParamParseValue(text As String, key As String) As String
            If String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(key) Then Return ""
            Dim pattern = "(?<![A-Za-z0-9_])" & Regex.Escape(key) & "([^\r\n]*?)(?=[\s;,&|]+[A-Za-z_][A-Za-z0-9_]*=|[\r\n]|$)"
            Dim m = Regex.Match(text, pattern, RegexOptions.IgnoreCase)
            If Not m.Success Then Return ""
            Return m.Groups(1).Value.Trim()
        End Function

        ''' <summary>
        ''' Pads s with pad to width and appends suffix; a longer s is cut to width, its last
        ''' character replaced by cutMark.
        ''' </summary>
        Public Function StringPadRight(s As String, width As Integer, pad As String, suffix As String, cutMark As Char) As String
            If s Is Nothing Then s = ""
            Dim padChar As Char = If(String.IsNullOrEmpty(pad), " "c, pad(0))
            If width > 0 AndAlso s.Length > width Then
                s = s.Substring(0, width - 1) & cutMark
            Else
                s = s.PadRight(Math.Max(width, 0), padChar)
            End If
            Return s & suffix
        End Function

        ''' <summary>
        ''' Text between the occurrence-th word1 (searched from startIndex) and the next word2
        ''' after it; without word2 the rest of the text. defaultValue when word1 is not found.
        ''' </summary>
        Public Function StringFindNextWordBetweenWord(text As String, word1 As String, word2 As String, occurrence As Integer, startIndex As Integer, defaultValue As String) As String
            If String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(word1) Then Return defaultValue
            Dim pos = Math.Max(startIndex, 0) - 1
            For i = 1 To Math.Max(occurrence, 1)
                If pos + 1 > text.Length Then Return defaultValue
                pos = text.IndexOf(word1, pos + 1, StringComparison.OrdinalIgnoreCase)
                If pos < 0 Then Return defaultValue
            Next
            Dim begin = pos + word1.Length
            Dim finish = If(String.IsNullOrEmpty(word2), -1, text.IndexOf(word2, begin, StringComparison.OrdinalIgnoreCase))
            If finish < 0 Then Return text.Substring(begin)
            Return text.Substring(begin, finish - begin)
        End Function

        ''' <summary>
        ''' prefix &amp; value &amp; suffix, or "" when value is empty.
        ''' </summary>
        Public Function StringAddIfNotEmpty(prefix As String, value As String, suffix As String) As String
            If String.IsNullOrEmpty(value) Then Return ""
            Return prefix & value & suffix
        End Function

        ''' <summary>
        ''' Removes trailing blanks, CR and LF.
        ''' </summary>
        Public Function StringTrimEndBlankCrLf(s As String) As String
            If s Is Nothing Then Return Nothing
            Return s.TrimEnd(" "c, ControlChars.Cr, ControlChars.Lf)
        End Function

    End Module

    Public Module JF_ToolsStringExtensions

        ''' <summary>
        ''' True when s is Like (ignoring case) one of the patterns.
        ''' </summary>
        <Extension()>
        Public Function StringIsLikeOneElementInListOfString(s As String, patterns As List(Of String)) As Boolean
            If s Is Nothing OrElse patterns Is Nothing Then Return False
            For Each pattern In patterns
                If pattern IsNot Nothing AndAlso CompilerServices.LikeOperator.LikeString(s, pattern, CompareMethod.Text) Then Return True
            Next
            Return False
        End Function

    End Module

End Namespace
