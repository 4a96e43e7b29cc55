' Holds the status codes that the JobPlaner and JobServer steps apply to process-group objects,
' with Description and PropertyOrder attributes for editing. Each string property keeps a private
' backing field and reads back a built-in default whenever that field is Nothing or empty, so
' blanking a value restores its default. The Mask properties give the import statuses as fixed
' ten-character text. CheckIfStatusIsAllowed applies the like and not-like lists to an object's
' current status. Option Compare Text makes the equality and Like tests here case-insensitive.
Option Compare Text

Imports VALSALOR.Tools
Imports VALSALOR.Tools.OrderedPropertyGrid
Imports System.ComponentModel

Namespace ProcessGroupConfig

    Public Class StatusConfig

        Private JobPlanerObjectStatusSetTo_lp As String
        <Description("Defines to which status the objects ProcessGroupCol is set to, when the JobServer runs the JobPlaner-Task" & vbCrLf & "Example: A [Default=A]")> _
        <PropertyOrder(11)> _
        Public Property JobPlanerObjectStatusSetTo() As String
            Get
                ' A Nothing field compares equal to "", so an unset or emptied value reads as "A";
                ' only non-empty stored text is returned as is.
                Return JF_Tools.IIfG(JobPlanerObjectStatusSetTo_lp = "", "A", JobPlanerObjectStatusSetTo_lp)
            End Get
            Set(ByVal value As String)
                JobPlanerObjectStatusSetTo_lp = value
            End Set
        End Property

        Private JobPlanerObjectStateChangeAllowIfStatusIsLike_lp As String
        <Description("Defines which ProcessGroupStatus value the objekt may have that the new ProcesStatus of the object will be set" & vbCrLf & "Example: D;N;W [Default=D;N;W]")> _
        <PropertyOrder(12)> _
        Public Property JobPlanerObjectStateChangeAllowIfStatusIsLike() As String
            Get
                ' Each part of this list, split on ';' or ',', is used as a Like pattern in
                ' CheckIfStatusIsAllowed, so wildcards such as "D*" also work.
                Return JF_Tools.IIfG(JobPlanerObjectStateChangeAllowIfStatusIsLike_lp = "", "D;N;W", JobPlanerObjectStateChangeAllowIfStatusIsLike_lp)
            End Get
            Set(ByVal value As String)
                JobPlanerObjectStateChangeAllowIfStatusIsLike_lp = value
            End Set
        End Property

        Private JobPlanerObjectStateChangeAllowIfStatusIsNOTLike_lp As String
        <Description("Defines which ProcessGroupStatus value the objekt may NOT have that the new ProcesStatus of the object will be set" & vbCrLf & "Example: A [Default=A]")> _
        <PropertyOrder(13)> _
        Public Property JobPlanerObjectStateChangeAllowIfStatusIsNOTLike() As String
            Get
                ' These patterns are checked first, and a match rejects the change even if the
                ' allow list would also match.
                Return JF_Tools.IIfG(JobPlanerObjectStateChangeAllowIfStatusIsNOTLike_lp = "", "A", JobPlanerObjectStateChangeAllowIfStatusIsNOTLike_lp)
            End Get
            Set(ByVal value As String)
                JobPlanerObjectStateChangeAllowIfStatusIsNOTLike_lp = value
            End Set
        End Property

        Private JobServerObjectImportNewStatusSetTo_lp As String
        <Description("Defines to which ProcessGroupStatus a new imported Object will be set to. #Doc: !!Max Length = 10!! Chars" & vbCrLf & _
"#Example: 'N' [Default=N]")> _
        <PropertyOrder(21)> _
        Public Property JobServerObjectImportNewStatusSetTo() As String
            Get
                Return JF_Tools.IIfG(JobServerObjectImportNewStatusSetTo_lp = "", "N", JobServerObjectImportNewStatusSetTo_lp)
            End Get
            Set(ByVal value As String)
                JobServerObjectImportNewStatusSetTo_lp = value
            End Set
        End Property
        <Browsable(False)> _
        Public ReadOnly Property JobServerObjectImportNewStatusSetToMask() As String
            Get
                ' Always exactly ten characters: "N" becomes "N" plus nine spaces, and a value of
                ' twelve characters keeps only its first ten after trimming.
                Return JobServerObjectImportNewStatusSetTo.Trim.PadRight(10).Substring(0, 10)
            End Get
        End Property

        Private JobServerObjectImportUpdateStatusSetTo_lp As String
        <Description("Defines to which ProcessGroupStatus a updatet Object will be set to. #Doc: !!Max Length = 10!! Chars" & vbCrLf & _
"#Doc: Status '-' means do not change status while object is updating during import process" & vbCrLf & _
"#Example: - [Default=-]")> _
        <PropertyOrder(22)> _
        Public Property JobServerObjectImportUpdateStatusSetTo() As String
            Get
                Return JF_Tools.IIfG(JobServerObjectImportUpdateStatusSetTo_lp = "", "-", JobServerObjectImportUpdateStatusSetTo_lp)
            End Get
            Set(ByVal value As String)
                JobServerObjectImportUpdateStatusSetTo_lp = value
            End Set
        End Property
        <Browsable(False)> _
        Public ReadOnly Property JobServerObjectImportUpdStatusSetToMask() As String
            Get
                Return JobServerObjectImportUpdateStatusSetTo.Trim.PadRight(10).Substring(0, 10)
            End Get
        End Property

        Private JobServerObject_UGMaster_Befor_UGNonMaster_lp As TriState = TriState.UseDefault
        <Description("Defines  if 'UGMaster' Objects will be processed before 'UGNonMaster' Objects" & vbCrLf & _
                     "[Default=True]")> _
        <PropertyOrder(23)> _
        Public Property JobServerObject_UGMaster_Befor_UGNonMaster() As TriState
            Get
                ' Reading replaces UseDefault with True in the field itself, so callers never get
                ' UseDefault back.
                If JobServerObject_UGMaster_Befor_UGNonMaster_lp = TriState.UseDefault Then JobServerObject_UGMaster_Befor_UGNonMaster_lp = TriState.True
                Return JobServerObject_UGMaster_Befor_UGNonMaster_lp
            End Get
            Set(ByVal value As TriState)
                JobServerObject_UGMaster_Befor_UGNonMaster_lp = value
            End Set
        End Property

        ''' <summary>
        ''' Empty strings make each string getter fall back to its default, and the TriState gets
        ''' True, which is what its getter yields for UseDefault.
        ''' </summary>
        Public Sub ResetToDefaultValues()
            JobPlanerObjectStateChangeAllowIfStatusIsLike = ""
            JobPlanerObjectStateChangeAllowIfStatusIsNOTLike = ""
            JobPlanerObjectStatusSetTo = ""
            JobServerObject_UGMaster_Befor_UGNonMaster = TriState.True
            JobServerObjectImportUpdateStatusSetTo = ""
            JobServerObjectImportNewStatusSetTo = ""
        End Sub

        ''' <summary>
        ''' The not-like list rejects first, then any allow match accepts, and otherwise the result
        ''' is False unless both lists are blank. With the defaults, "A" is rejected by the first
        ''' loop, "N" is accepted by the second, and "X" matches neither and ends False.
        ''' </summary>
        Public Function CheckIfStatusIsAllowed(ByVal ProcessStatusCheck As String) As Boolean
            For Each NotAllowStatus As String In JobPlanerObjectStateChangeAllowIfStatusIsNOTLike.Trim.Split(";,".ToCharArray)
                ' Empty patterns, as from "A;;B" or a trailing ';', and an empty status are
                ' skipped, so they cannot reject everything.
                If (ProcessStatusCheck Like NotAllowStatus) And (NotAllowStatus <> "" And ProcessStatusCheck <> "") Then Return False
            Next

            For Each AllowStatus As String In JobPlanerObjectStateChangeAllowIfStatusIsLike.Trim.Split(";,".ToCharArray)
                If (ProcessStatusCheck Like AllowStatus) Then Return True
            Next
            ' Since the getters replace empty text with defaults, both lists are blank here only
            ' when both stored values are whitespace; then every status except "P", in any case,
            ' is allowed.
            If (JobPlanerObjectStateChangeAllowIfStatusIsLike.Trim & JobPlanerObjectStateChangeAllowIfStatusIsNOTLike.Trim = "") AndAlso (ProcessStatusCheck.ToUpper <> "P") Then
                Return True
            Else
                Return False
            End If

        End Function

    End Class

End Namespace
