''' <summary>
''' Pairs a DS_cls with an EditValues_cls and records which column an edit should target. Two
''' setters share one target: setting by number stores "ProcStateCol" plus the value (for example,
''' "3" gives "ProcStateCol3"), while setting by name stores the name unchanged. Whichever setter
''' ran last decides ColumeNameEditTarget, and the other setter's own backing value is left as it
''' was.
''' </summary>
Public Class DSEdit_cls

#Region "Properties - DS"

    Private DS_lp As New DS_cls

    Public Sub ResetToDefaultData()
        ' Works on whatever DS currently holds, so it throws if DS was set to Nothing.
        DS.ResetToDefaultData()
    End Sub

    Public Property DS() As DS_cls
        Get
            Return DS_lp
        End Get
        Set(ByVal value As DS_cls)
            DS_lp = value
        End Set
    End Property

    Private EditValues_lp As New EditValues_cls

    Public Property EditValue As EditValues_cls
        Get
            Return EditValues_lp
        End Get
        Set(value As EditValues_cls)
            EditValues_lp = value
        End Set
    End Property

    Private ColumeNameEditTarget_SetBy_ProcStateColNum_lp As String

    Public Property ColumeNameEditTarget_SetBy_ProcStateColNum() As String
        Get
            Return ColumeNameEditTarget_SetBy_ProcStateColNum_lp
        End Get
        Set(ByVal value As String)
            ColumeNameEditTarget_SetBy_ProcStateColNum_lp = value
            ' The number arrives as text and is appended without any check, so a value of "" gives
            ' just "ProcStateCol".
            ColumeNameEditTarget_lp = "ProcStateCol" & value
        End Set
    End Property

    Private ColumeNameEditTarget_SetBy_ColumeName_lp As String

    Public Property ColumeNameEditTarget_SetBy_ColumeName() As String
        Get
            Return ColumeNameEditTarget_SetBy_ColumeName_lp
        End Get
        Set(ByVal value As String)
            ColumeNameEditTarget_SetBy_ColumeName_lp = value
            ColumeNameEditTarget_lp = value
        End Set
    End Property


    ''' <summary>
    ''' Written only by the two setters above; it stays Nothing until one of them is called.
    ''' </summary>
    Private ColumeNameEditTarget_lp As String

    Public ReadOnly Property ColumeNameEditTarget() As String
        Get
            Return ColumeNameEditTarget_lp
        End Get
    End Property

#End Region 'Properties - DS

End Class
