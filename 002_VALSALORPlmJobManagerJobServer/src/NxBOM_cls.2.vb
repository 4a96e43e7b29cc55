''' <summary>
''' Derived counts over the tree. Each count starts from the top-level nodes.
''' </summary>
Public Class NxBOM_cls
    Public Property Tree As ICollection(Of NxBOMNode_cls)

    Public ReadOnly Property AllNodesFlat As ICollection(Of NxBOMNode_cls)
        Get
            If allNodesFlat_lp Is Nothing Then
                ' Built once and cached, so later changes to Tree are not seen. Sorting by
                ' LineNumber restores source order.
                allNodesFlat_lp = Tree _
                   .Concat(Tree.SelectMany(Function(n) n.AllSubNodesFlat)) _
                   .OrderBy(Function(n) n.Part.LineNumber) _
                   .ToList()
            End If
            Return allNodesFlat_lp
        End Get

    End Property
    Private allNodesFlat_lp As ICollection(Of NxBOMNode_cls)


    Public ReadOnly Property LevelsN As Int32
        Get
            If Tree.Count > 0 Then
                ' Top level counts as one level. An empty tree gives 0.
                Return Tree.Max(Function(n) n.LevelsN) + 1
            Else
                LevelsN = 0
            End If
        End Get
    End Property

    Public ReadOnly Property Lev1CompUniqueN() As Int32
        Get
            Return Tree.Count
        End Get
    End Property

    Public ReadOnly Property Lev1CompN() As Int32
        Get
            ' Quantities of top-level lines only: "A x 2" and "B x 3" give 5.
            Return Tree.Sum(Function(n) n.Part.Count)
        End Get
    End Property

    Public ReadOnly Property CompsUniqueN() As Int32
        Get
            Return Tree.Sum(Function(n) n.CompsUniqueN + 1)
        End Get
    End Property

    Public ReadOnly Property CompsN() As Int32
        Get
            ' Each subtree is multiplied by its top node's quantity: Count 2 with CompsN 3
            ' gives (3+1)*2 = 8.
            Return Tree.Sum(Function(n) (n.CompsN + 1) * n.Part.Count)
        End Get
    End Property


End Class
