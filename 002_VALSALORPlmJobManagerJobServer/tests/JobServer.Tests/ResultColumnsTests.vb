Imports System.Drawing
Imports System.Text.RegularExpressions
Imports VALSALOR.PlmJobManager.JobServer.ProcessGroupConfig
Imports VALSALOR.Tools
Imports Xunit

Public Class ResultColumnsTests

    ''' <summary>
    ''' What the result grid does with a column definition: the cell text is the value of its
    ''' "[Key:Value]" part, and the first cell format whose pattern matches gives the colours.
    ''' </summary>
    Private Shared Function CellGet(column As ColumnDefinition, source As String) As (Text As String, Fore As Color, Back As Color)
        Dim options = If(column.MatchCaseSensitive, RegexOptions.None, RegexOptions.IgnoreCase)
        Dim text = If(Regex.IsMatch(source, column.ResultingRegExPattern, options),
                      Regex.Replace(source, column.ResultingRegExPattern, column.ResultingReplacement, options), "")
        For Each cellFormat In column.CellFormats
            If Regex.IsMatch(text, cellFormat.ResultingRegExPattern, If(cellFormat.MatchCaseSensitive, RegexOptions.None, RegexOptions.IgnoreCase)) Then
                Return (text, cellFormat.ForegroundColor, cellFormat.BackgroundColor)
            End If
        Next
        Return (text, Color.Empty, Color.Empty)
    End Function

    ''' <summary>
    ''' Job 8: a result column, stored as XML and read back, takes its cell text from the result
    ''' message and picks colours by substring, wildcard and regular expression.
    ''' </summary>
    <Fact>
    Public Sub ResultColumn_TakesValueOfCategory_AndPicksCellColours()
        Dim column As New ColumnDefinition With {.SearchPattern = "NX.Save(1)", .ColumnHeader = "Saved"}
        column.CellFormats.Add(New ColumnDefinitionCellFormat With {.ContentMatchingPattern = "ok"})
        column.CellFormats.Add(New ColumnDefinitionCellFormat With {.MatchingPatternType = ColumnDefinitionCellFormat.CellFormatPatternType.Wildcard,
                                                                    .ContentMatchingPattern = "Err?r*(1)", .BackgroundColor = Color.Red})
        column.CellFormats.Add(New ColumnDefinitionCellFormat With {.MatchingPatternType = ColumnDefinitionCellFormat.CellFormatPatternType.RegularExpression,
                                                                    .ContentMatchingPattern = "^W\d+$", .MatchCaseSensitive = True,
                                                                    .ForegroundColor = Color.FromArgb(0, 0, 128), .BackgroundColor = Color.Yellow})
        Dim columns As New ColumnDefinitions From {column}
        Dim back = JF_Tools.ObjectFromXml(Of ColumnDefinitions)(JF_Tools.ObjectToXml(columns)).Single()

        Assert.Equal(("OK.", Color.Black.ToArgb, Color.LightGreen.ToArgb), ArgbOf(CellGet(back, "load [NX.Save(1):OK.] done")))
        Assert.Equal(("Error 17 (1)", Color.Black.ToArgb, Color.Red.ToArgb), ArgbOf(CellGet(back, "[NX.Save(1):Error 17 (1)] [Other:OK]")))
        Assert.Equal(("W12", Color.Navy.ToArgb, Color.Yellow.ToArgb), ArgbOf(CellGet(back, "[NX.Save(1):W12]")))
        Assert.Equal(("w12", 0, 0), ArgbOf(CellGet(back, "[nx.save(1):w12]")))
        Assert.Equal(("", 0, 0), ArgbOf(CellGet(back, "[NX.Save(2):OK] [NX.SaveX1):OK]")))

        ' Switched to a regular expression, the column keeps the same pattern and replacement.
        back.MatchingPatternType = ColumnDefinition.ColumnMatchingPatternType.RegularExpression
        Assert.Equal("OK", CellGet(back, "x [NX.Save(1):OK] y").Text)
        back.SearchPattern = "^(\w+)-(\d+)$" : back.Replacement = "$2/$1"
        Assert.Equal("42/pump", CellGet(back, "pump-42").Text)
    End Sub

    Private Shared Function ArgbOf(cell As (Text As String, Fore As Color, Back As Color)) As (String, Integer, Integer)
        Return (cell.Text, cell.Fore.ToArgb, cell.Back.ToArgb)
    End Function

End Class
