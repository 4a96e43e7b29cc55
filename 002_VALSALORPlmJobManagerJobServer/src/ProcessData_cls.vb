Option Compare Text

''' <summary>
''' Process data of one object, written to the job XML inside ObjectData_cls.
''' </summary>
<Serializable()>
Public Class ProcessData_cls
    Implements IEquatable(Of ProcessData_cls)

    Public Sub New()
        ProcessResultCode = ""
    End Sub

    ''' <summary>
    ''' Result code of the form GROUP-nn, e.g. "OK-01", "WRN-03" or "ERR-12", where GROUP is a
    ''' default result group (ProcessResult_enum). Several codes may be joined by a split char, e.g.
    ''' "OK-01:ERR-12". "UNK-01" stands for a result that was not set.
    ''' </summary>
    Public Property ProcessResultCode As String

    ''' <summary>
    ''' The default result group of one code: the text before its first "-" as the name of a
    ''' ProcessResult_enum member, ignoring case (Option Compare Text). Nothing when it names none,
    ''' e.g. for "UNK-01" or "".
    ''' </summary>
    Friend Shared Function ResultGroupGet(ResultCode_p As String) As ProcessResult_enum?
        If String.IsNullOrEmpty(ResultCode_p) Then Return Nothing
        Dim GroupName_l As String = ResultCode_p.Split("-"c)(0).Trim
        For Each Group_l As ProcessResult_enum In [Enum].GetValues(GetType(ProcessResult_enum))
            If GroupName_l = Group_l.ToString Then Return Group_l
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reduces ProcessResultCode to the one code of the most severe default result group (ERR over
    ''' WRN over OK, the order of the ProcessResult_enum values). The codes are split at
    ''' SplitChar_p, and the first code of the winning group is kept. When no code belongs to a
    ''' default group, ProcessResultCode stays as it is. Examples with ":": "OK-01:ERR-12:WRN-03"
    ''' gives "ERR-12", "UNK-01:WRN-03" gives "WRN-03", "UNK-01" and "" stay.
    ''' </summary>
    ''' <param name="Flag1_p">False at the only call. No file shows what True would change, so it
    ''' has no effect.</param>
    ''' <param name="SplitChar_p">Separator between codes.</param>
    ''' <param name="Flag2_p">False at the only call. No file shows what True would change, so it
    ''' has no effect.</param>
    Public Sub ResultSetbyDefaultResGroups(Flag1_p As Boolean, SplitChar_p As Char, Flag2_p As Boolean)
        If String.IsNullOrEmpty(ProcessResultCode) Then Exit Sub

        Dim ResultCode_l As String = Nothing
        Dim ResultGroup_l As ProcessResult_enum? = Nothing
        For Each Code_l As String In ProcessResultCode.Split(SplitChar_p)
            Dim CodeGroup_l As ProcessResult_enum? = ResultGroupGet(Code_l)
            If CodeGroup_l.HasValue AndAlso (Not ResultGroup_l.HasValue OrElse CodeGroup_l.Value > ResultGroup_l.Value) Then
                ResultGroup_l = CodeGroup_l
                ResultCode_l = Code_l.Trim
            End If
        Next

        If ResultGroup_l.HasValue Then ProcessResultCode = ResultCode_l
    End Sub

    Public Overloads Function Equals(other As ProcessData_cls) As Boolean Implements IEquatable(Of ProcessData_cls).Equals
        If ReferenceEquals(Nothing, other) Then Return False
        If ReferenceEquals(Me, other) Then Return True
        Return Object.Equals(other.ProcessResultCode, ProcessResultCode)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then Return False
        If ReferenceEquals(Me, obj) Then Return True
        If Not Object.Equals(obj.GetType, GetType(ProcessData_cls)) Then Return False
        Return Equals(DirectCast(obj, ProcessData_cls))
    End Function

    Public Overrides Function GetHashCode() As Integer
        If ProcessResultCode Is Nothing Then Return 0
        Return ProcessResultCode.GetHashCode And &H7FFFFFFF
    End Function

End Class
