' Decides whether a named reference record passes a set of export filters. Callers fill the three
' pattern lists and set the TC-file flag, then query the default property with a
' NamedRef_Info_cls. The property applies the flag first, then each list in turn, and stops at the
' first rejection. Pattern matching is delegated to the StringIsLikeOneElementInListOfString
' extension imported here.
Imports VALSALOR.Tools


Public Class NamedRef_FilterCondition_cls

#Region "Variablen"

    Private _ReferenceInculdeList As List(Of String)
    Private _TcFile_NEInculdeList As List(Of String)
    Private _OrigFile_NEInculdeList As List(Of String)


    Private _TCFileObjectsOnly As Boolean

#End Region 'Variablen

#Region "Properties"


    ''' <summary>
    ''' A List of String Like Expressions that describes the Named Ref you want to Export.<br/>
    ''' Supported Wildcards: *, [].<br/>
    ''' </summary>
    Public Property ReferenceInculdeList() As List(Of String)
        Get
            Return Me._ReferenceInculdeList
        End Get
        Set
            _ReferenceInculdeList = Value
        End Set
    End Property

    ''' <summary>
    ''' Tc-File NE List (Ref-File) <br/>
    ''' Supported Wildcards: *, [].
    ''' </summary>
    Public Property TcFile_NEInculdeList() As List(Of String)
        Get
            Return Me._TcFile_NEInculdeList
        End Get
        Set
            _TcFile_NEInculdeList = Value
        End Set
    End Property

    ''' <summary>
    ''' Orig-File NE List.<br/>
    ''' Supported Wildcards: *, [].
    ''' </summary>
    Public Property OrigFile_NEInculdeList() As List(Of String)
        Get
            Return Me._OrigFile_NEInculdeList
        End Get
        Set
            _OrigFile_NEInculdeList = Value
        End Set
    End Property


    Public Property TCFileObjectsOnly() As Boolean
        Get
            Return Me._TCFileObjectsOnly
        End Get
        Set
            _TCFileObjectsOnly = Value
        End Set
    End Property

#End Region ' Properties


    ''' <summary>
    ''' Lists start empty rather than Nothing, so all three list checks run until a caller sets a
    ''' list to Nothing to skip it.
    ''' </summary>
    Public Sub New()

        Me.ReferenceInculdeList = New List(Of String)
        Me.TcFile_NEInculdeList = New List(Of String)
        Me.OrigFile_NEInculdeList = New List(Of String)

        Me.TCFileObjectsOnly = False

    End Sub


    ''' <summary>
    ''' When true, Object should be Exported.
    ''' </summary>
    Default Public ReadOnly Property doAdd(NamedRef_Info_p As NamedRef_Info_cls) As Boolean
        Get
            doAdd = True

            ' And does not short-circuit, so IsTCFileObject is read even when the flag is off; the
            ' argument must therefore not be Nothing.
            If TCFileObjectsOnly = True And NamedRef_Info_p.IsTCFileObject = False Then
                doAdd = False
                Exit Property
            End If

            ' A Nothing list disables its filter and leaves doAdd unchanged. Each list that is
            ' checked is a required condition. For example, a reference that matches
            ' ReferenceInculdeList but whose TC file name matches nothing in TcFile_NEInculdeList
            ' is rejected.
            If Me.ReferenceInculdeList IsNot Nothing Then
                doAdd = NamedRef_Info_p.NamedReference.StringIsLikeOneElementInListOfString(Me.ReferenceInculdeList)
                If doAdd = False Then
                    Exit Property
                End If
            End If


            If Me.TcFile_NEInculdeList IsNot Nothing Then
                doAdd = NamedRef_Info_p.NamedRefTcPFile_name_NE.StringIsLikeOneElementInListOfString(Me.TcFile_NEInculdeList)
                If doAdd = False Then
                    Exit Property
                End If
            End If

            ' This is the last filter, so its match result is returned directly with no early
            ' exit.
            If Me.OrigFile_NEInculdeList IsNot Nothing Then
                doAdd = NamedRef_Info_p.NamedRefFileName_NE.StringIsLikeOneElementInListOfString(Me.OrigFile_NEInculdeList)
            End If
        End Get
    End Property


End Class
