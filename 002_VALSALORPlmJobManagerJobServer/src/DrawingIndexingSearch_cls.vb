' Holds drawing index entries for one object table ID and builds per-sheet full-text strings from
' them. Option Compare Text makes the string "=" in the sheet filter case-insensitive. Each entry
' carries a value, a text or non-text type, its sheet and view, and optional coordinates.
Option Compare Text

Imports System.ComponentModel

Public Class DrawingIndexingSearch_cls

#Region "Constants"

    Public Const DISRelationName As String = "DISRelation"

#End Region


#Region "Constructors"

    Public Sub New()
        DrawingIndexingValues = New List(Of DrawingIndexingValue_cls)
    End Sub

#End Region


#Region "Properties"

    Public Property ObjectTblID As Guid

    Public Property DrawingIndexingValues As List(Of DrawingIndexingValue_cls)
    ''' <summary>
    ''' grouped by inSheet
    ''' </summary>
    Public ReadOnly Property DrawingIndexingValuesFullText As List(Of DrawingIndexingValueFullText_cls)
        Get
            Dim Result As New List(Of DrawingIndexingValueFullText_cls)
            ' Recomputed on every read. An empty list gives an empty result. Distinct uses default
            ' string equality, so it is case-sensitive, while the Where filter below ignores case.
            Dim allSheets = From obj As DrawingIndexingValue_cls In DrawingIndexingValues Select obj.inSheet Distinct
            For Each SN In allSheets
                'create new
                Dim NewFullText As New DrawingIndexingValueFullText_cls(SN)
                'all objects with that sheet number
                Dim SheetNumberObjects As List(Of DrawingIndexingValue_cls) = (From obj In DrawingIndexingValues Where obj.inSheet = SN).ToList
                'fill with values
                NewFullText.AllValues = " " & String.Join(" ", (From div_obj As DrawingIndexingValue_cls In SheetNumberObjects Select div_obj.Value).Distinct)
                'all values of type TEXT
                NewFullText.AllText = " " & String.Join(" ", (From div_obj As DrawingIndexingValue_cls In SheetNumberObjects Where div_obj.Type = DrawingIndexingTypeEnum.TXT Select div_obj.Value).Distinct)
                'all values whithout type TEXT
                NewFullText.AllNonText = " " & String.Join(" ", (From div_obj As DrawingIndexingValue_cls In SheetNumberObjects Where div_obj.Type <> DrawingIndexingTypeEnum.TXT Select div_obj.Value).Distinct)
                'add to collection
                Result.Add(NewFullText)
            Next
            Return Result
        End Get
    End Property

#End Region

End Class

Public Class DrawingIndexingValue_cls

#Region "Constructors"

    Public Sub New()
        EntityHandel = ""
        Value = ""
        Type = DrawingIndexingTypeEnum.TXT
        inSheet = ""
        inView = ""
        ' Nothing leaves the nullable coordinates without a value, so a missing position is
        ' distinct from zero.
        CoordinateX = Nothing
        CoordinateY = Nothing
        CoordinateZ = Nothing
    End Sub

#End Region

#Region "Properties"

    Public Property EntityHandel As String

    Public Property Value As String

    Public Property Type As DrawingIndexingTypeEnum

    Public Property inSheet As String

    Public Property inView As String

    Public Property CoordinateX As Nullable(Of Double)

    Public Property CoordinateY As Nullable(Of Double)

    Public Property CoordinateZ As Nullable(Of Double)

#End Region

End Class

Public Class DrawingIndexingValueFullText_cls

#Region "Constructors"

    Public Sub New(sheetNumber_p As String)
        inSheet = sheetNumber_p
    End Sub

#End Region

#Region "Properties"

    Public Property AllValues As String = ""

    Public Property AllText As String = ""

    Public Property AllNonText As String = ""

    ''' <summary>
    ''' The initializer converts -1 to the string "-1", but the only constructor overwrites it with
    ''' the sheet number.
    ''' </summary>
    Public Property inSheet As String = -1

#End Region

End Class
