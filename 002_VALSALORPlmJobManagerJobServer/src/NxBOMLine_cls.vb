' Turns one text line of a BOM listing into an immutable record of name, count and indentation
' depth, or returns Nothing when the line does not fit the pattern.
Imports System.Text.RegularExpressions

Public Class NxBOMLine_cls
    Private Sub New(lineNumber As Integer, name As String, count As Integer, nestingLevel As Integer)
        _LineNumber = lineNumber
        _Name = name
        _Count = count
        _NestingLevel = nestingLevel
    End Sub

    Public ReadOnly Property LineNumber As Integer
    Public ReadOnly Property Name As String
    Public ReadOnly Property Count As Integer
    Public ReadOnly Property NestingLevel As Integer

    Public Shared Function ParseFrom(partLine_p As String, partLineNumber_p As Integer) As NxBOMLine_cls

        ' Each leading whitespace character adds one nesting level, and the greedy name runs up to
        ' the last " x " before the trailing digits. For example, "  Bolt M6 x 4" gives nesting 2,
        ' name "Bolt M6" and count 4. A count too large for Integer makes Integer.Parse throw.
        Dim match = Regex.Match(partLine_p, "^(?<nesting>\s*)(?<name>.+)\s+x\s+(?<count>\d+)$")
        If Not match.Success Then Return Nothing

        Return New NxBOMLine_cls(
                LineNumber:=partLineNumber_p,
                Name:=match.Groups("name").Value,
                Count:=Integer.Parse(match.Groups("count").Value),
                NestingLevel:=match.Groups("nesting").Value.Length
            )
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("#{3}: {0}, Count: {1}, CurLevel: {2}", Name, Count, NestingLevel, LineNumber)
    End Function

End Class
