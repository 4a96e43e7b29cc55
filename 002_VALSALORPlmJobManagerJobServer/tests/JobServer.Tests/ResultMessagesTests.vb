Imports JobManagerResultSections
Imports VALSALOR.PlmJobManager.JobServer
Imports Xunit

''' <summary>
''' Counting result messages by their "[KEY:VALUE]" parts, and the shared result sections.
''' </summary>
Public Class ResultMessagesTests

    ''' <summary>
    ''' AddEntry is given object class, site, column and message, but the keys it files under begin
    ''' with the site (site#class#column#result key#message part), and each key holds a list whose
    ''' size is the count.
    ''' </summary>
    <Fact>
    Public Sub AddEntry_CountsNormalisedMessageParts()
        Dim errors As New ProcessErrorsByResMsg_cls
        ' Traced through the expected counts: the OK part and the WRN:slow part are not counted,
        ' 'Dif.Tif:ERR p.3' and ' Dif.Tif:ERR ' both land on 'Dif.Tif:ERR' (2), and
        ' 'ERR:Ref.nf:a.prt:b.prt', 'ERR:Ref.nf:a.prt,c.prt' and 'ERR:Ref.nf:a.prt' all land on
        ' one MD key (3).
        errors.AddEntry("IR", "S1", "ProcStateCol03", "[DC:Dif.Tif:OK,Dif.Tif:ERR p.3][MD:ERR:Ref.nf:a.prt:b.prt][EX:ERR:no file,WRN:slow]")
        errors.AddEntry("IR", "S1", "ProcStateCol03", "[DC: Dif.Tif:ERR ][MD:ERR:Ref.nf:a.prt,c.prt]")
        errors.AddEntry("IR", "S1", "ProcStateCol03", "[DC:Dif.Tif:WRN][MD:WRN:old][MD:ERR:Ref.nf:a.prt]")
        ' Text with no bracketed part, or whose key part is too long to be a key, is filed whole
        ' under an empty result key.
        errors.AddEntry("IR", "S2", "ProcStateCol03", "Timeout after 600s")
        errors.AddEntry("IR", "S2", "ProcStateCol03", "[This key is far too long to be a key:x]")

        Dim counts = errors.entires.ToDictionary(Function(e) e.Key, Function(e) e.Value.Count)
        Assert.Equal(New Dictionary(Of String, Integer) From {
            {"S1#IR#ProcStateCol03#DC#Dif.Tif:ERR", 2},
            {"S1#IR#ProcStateCol03#DC#Dif.Tif:WRN", 1},
            {"S1#IR#ProcStateCol03#MD#ERR:Ref.nf:a.prt", 3},
            {"S1#IR#ProcStateCol03#MD#WRN:old", 1},
            {"S1#IR#ProcStateCol03#EX#ERR:no file", 1},
            {"S2#IR#ProcStateCol03##Timeout after 600s", 1},
            {"S2#IR#ProcStateCol03##[This key is far too long to be a key:x]", 1}}, counts)
        Dim md = errors.entires("S1#IR#ProcStateCol03#MD#ERR:Ref.nf:a.prt")
        Assert.Equal({"IR", "S1", "ProcStateCol03", "MD", "ERR:Ref.nf:a.prt"}, {md.ObjectClass, md.FromSiteID, md.ProcStateCol, md.ResultKey, md.ErrMessage})
    End Sub

    <Fact>
    Public Sub AddCopy_SharesSectionsBetweenGroups()
        Dim secA As New ResultSec_cls With {.Key = "A"}
        Dim secB As New ResultSec_cls With {.Key = "B"}
        Dim g1 As New ResultSecs_cls("G1", "1") With {.ResultSec_Objs = New List(Of ResultSec_cls) From {secA, secB}}
        Dim g2 As New ResultSecs_cls("G2", "2") With {.ResultSec_Objs = New List(Of ResultSec_cls) From {New ResultSec_cls With {.Key = "B"}, New ResultSec_cls With {.Key = "C"}}}

        ' A fresh collection already has a Default group keyed "Default", finds no group for an
        ' unknown key and lists no keys.
        Dim sections As New ProcessResultSections_cls
        Assert.Equal("Default", sections.Default.Key)
        Assert.Null(sections.ResultGroupGet(g1))
        Assert.Empty(sections.ResultSecsKeysGet)
        ' The test expects a True first flag to make the stored copy the Default; g2, added with
        ' False, leaves Default on the copy of g1.
        sections.AddCopy(g1, True, True)
        sections.AddCopy(g2, False, False)

        ' Copies, not the given groups; section B is one object in both groups.
        Dim copy1 = sections.ResSecsGet("G1")
        Dim copy2 = sections.ResultGroupGet(g2)
        Assert.NotSame(g1, copy1)
        Assert.Same(copy1, sections.Default)
        Assert.NotSame(secA, copy1.ResultSec_Objs(0))
        ' Groups and their sections are stored as copies, but a section whose key is already
        ' stored is reused, so g2's own B instance gives way to the B copied from g1.
        Assert.Same(copy1.ResultSec_Objs(1), copy2.ResultSec_Objs(0))
        Assert.Same(copy2.ResultSec_Objs(0), sections.ResultSecGet(g1, secB))
        Assert.Equal({"B", "C"}, copy2.ResultSec_Objs.Select(Function(s) s.Key).ToArray)

        ' A group of a known key keeps the stored copy.
        sections.AddCopy(New ResultSecs_cls("G2", "3"), True, False)
        ' A group whose key is already stored keeps the stored copy and its two sections, yet
        ' Default still moves to it.
        Assert.Same(copy2, sections.Default)
        Assert.Equal(2, copy2.ResultSec_Objs.Count)
        Assert.Equal({"G1", "G2"}, sections.ResultSecsKeysGet)

        ' After removal by group, lookups for its key return Nothing.
        sections.ResultSecsObjRemove(g1)
        Assert.False(sections.Contains("G1"))
        Assert.Null(sections.ResSecsGet("G1"))
        Assert.Equal({copy2}, sections.ResultSecsObjectsGet)
        sections.ResultSecsClear()
        Assert.Empty(sections.ResultSecsKeysGet)
    End Sub

End Class
