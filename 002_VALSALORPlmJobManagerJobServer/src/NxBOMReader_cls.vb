''' <summary>
''' Builds a BOM tree from the indented text lines of the file-processing object given to the
''' constructor. ReadBOM parses the lines into BOMParts and then calls GetChildNodes from position 1
''' with no parent. GetChildNodes reads BOMParts, so it works only after ReadBOM has filled it. Each
''' recursive call takes the run of lines indented deeper than its parent and hands back the
''' position where it stopped.
''' </summary>
Public Class NxBOMReader_cls

    Sub New(NXBOM_Struc_fp_p As VALSALOR.Tools.JF_ToolsFile.JF_FileProcessing_cls)
        _NXBOM_Struc_fp = NXBOM_Struc_fp_p
    End Sub

    Private ReadOnly Property NXBOM_Struc_fp As VALSALOR.Tools.JF_ToolsFile.JF_FileProcessing_cls

    Private Property BOMParts As List(Of NxBOMLine_cls)

#Region "Methoden"

    Public Function ReadBOM() As NxBOM_cls
        ' Line numbers count from 1 over the lines already filtered for empties and comments.
        ' Lines that fail to parse are dropped after numbering.
        BOMParts = NXBOM_Struc_fp _
                   .ListOfString_LinesWithOutEmptyOrCommentOut_TextLines _
                   .Select(Function(line, lineIndex) NxBOMLine_cls.ParseFrom(line, lineIndex + 1)) _
                   .Where(Function(part) part IsNot Nothing) _
                   .ToList()
        Dim NxBOM_Obj = New NxBOM_cls()
        NxBOM_Obj.Tree = GetChildNodes(Nothing, 1)
        Return NxBOM_Obj
    End Function

    Function GetChildNodes(parentBOMNode As NxBOMNode_cls, nextLineNum_in As Int32, Optional ByRef nextLineNum_out As Integer = -1) As ICollection(Of NxBOMNode_cls)
        Dim result As New List(Of NxBOMNode_cls)

        'Determines wether comming lines are class 
        Dim nestingLevel = If(parentBOMNode Is Nothing, -1, parentBOMNode.Part.NestingLevel)

        'Repetition traversal of the BOM source text, starting with the first line after the parentBOMNode-line
        Dim i As Integer = nextLineNum_in
        Do
            nextLineNum_out = i
            If i > BOMParts.Count Then
                Exit Do
            End If

            'next line
            Dim part = BOMParts(i - 1)
            If part.NestingLevel <= nestingLevel Then
                Exit Do

            End If
            'New Node for the BOMPart
            Dim currentBOMNode = New NxBOMNode_cls(part)
            result.Add(currentBOMNode)

            'recrusive fetch of children nodes
            currentBOMNode.ChildNodes = GetChildNodes(currentBOMNode, i + 1, i)
        Loop

        Return result

    End Function


#End Region


End Class
