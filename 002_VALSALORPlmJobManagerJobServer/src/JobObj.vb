' Models the names used to address objects: strings that start with "@DB" or "@FS", followed by
' parts joined by a separator character. ObjectCliName_cls builds these strings (ToString,
' DefaultObjectCliName, Build, the *_gen helpers) and reads them back (TryParse, Parse), choosing
' a separator that does not occur in the parts. Its equality and hash use Item, Rev, ObjectId and
' ObjectTypeCLI. PostAction_cls and ObjectDataToUpdate_cls are serializable holders: a post action
' for a Guid-keyed table row, carrying the column/value pairs to write. Option Compare Text makes
' the VB = and <> string comparisons here case-insensitive.
Option Compare Text

Imports System.Xml.Serialization

<Serializable>
Public Class ObjectCliName_cls
    Implements IEquatable(Of ObjectCliName_cls)

#Region "Constants"

    Public Const DefaultSplitChar_gcon = "/"c
    Public Const FsRevName_gcon = "FS"
    Public Const FsPreNameP1_gcon = "@FS"
    Public Const FsPreName_gcon = FsPreNameP1_gcon & DefaultSplitChar_gcon

#End Region

    ''' <summary>
    ''' Empty strings let ToString and DefaultObjectCliName pick their shortest form.
    ''' </summary>
    Public Sub New()
        Item = String.Empty
        Rev = String.Empty
        ObjectId = String.Empty
        ObjectName = String.Empty
        ObjectTypeCLI = String.Empty
    End Sub

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(ObjectTypeCLI) AndAlso String.IsNullOrEmpty(ObjectId) Then
            Return String.Format("{1}{0}{2}{0}{3}", SplitChar, "@DB", Item, Rev)
        ElseIf String.IsNullOrEmpty(ObjectId) Then
            Return String.Format("{1}{0}{2}{0}{3}{0}{4}", SplitChar, "@DB", Item, Rev, ObjectTypeCLI)
        Else
            Return String.Format("{1}{0}{2}{0}{3}{0}{4}{0}{5}", SplitChar, "@DB", Item, Rev, ObjectTypeCLI, ObjectId)
        End If
    End Function
    ''' <summary>
    ''' Is the Item in ObjectCliName.
    ''' </summary>
    Property Item As String

    ''' <summary>
    ''' Get ITEMID CLI Wrapper.
    ''' </summary>
    Public ReadOnly Property ItemIdCLI(ItemId_p As String) As String
        Get
            Return ItemIdCLI_gen(ItemId_p)
        End Get
    End Property
    ''' <summary>
    ''' This is the ObjectCliName_cls.Item value in CLI.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property DefaultObjectCliName As String
        Get
            ' Unlike ToString, this always joins with "/", whatever the parts contain, and it also
            ' drops Rev when Rev, type and id are all empty. Example: Item "A" alone gives
            ' "@DB/A".
            If String.IsNullOrEmpty(ObjectTypeCLI) AndAlso String.IsNullOrEmpty(ObjectId) AndAlso String.IsNullOrEmpty(Rev) Then
                Return String.Format("{1}{0}{2}", DefaultSplitChar_gcon, "@DB", Item)
            ElseIf String.IsNullOrEmpty(ObjectTypeCLI) AndAlso String.IsNullOrEmpty(ObjectId) Then
                Return String.Format("{1}{0}{2}{0}{3}", DefaultSplitChar_gcon, "@DB", Item, Rev)
            ElseIf String.IsNullOrEmpty(ObjectId) Then
                Return String.Format("{1}{0}{2}{0}{3}{0}{4}", DefaultSplitChar_gcon, "@DB", Item, Rev, ObjectTypeCLI)
            Else
                Return String.Format("{1}{0}{2}{0}{3}{0}{4}{0}{5}", DefaultSplitChar_gcon, "@DB", Item, Rev, ObjectTypeCLI, ObjectId)
            End If
        End Get
    End Property


    Public Shared ReadOnly Property ItemIdCLI_gen(ItemId_p As String) As String
        Get
            ' Static locals keep the last id and its result between calls, so the cache holds a
            ' single entry shared by all callers. The ids compare case-sensitively, so an id that
            ' differs only in case gets its own name.
            Static ItemIdCLI_lp As String = ""
            Static ItemId_lp As String = ""
            If StrComp(ItemId_lp, ItemId_p, CompareMethod.Binary) <> 0 Then
                ' The separator is the first of CLISeperatorGet's candidates absent from the id.
                ' Example: "A/B" gives "@DB@A/B".
                ItemIdCLI_lp = "@DB" & CLISeperatorGet(ItemId_p) & ItemId_p
                ItemId_lp = ItemId_p
            End If

            Return ItemIdCLI_lp
        End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property ItemIdCLI As String
        Get
            Return ItemIdCLI_gen(Item)
        End Get
    End Property

    ''' <summary>
    ''' Is the ItemRev in ObjectCliName.
    ''' </summary>
    Property Rev As String

    ''' <summary>
    ''' Is the ObjectsTCUID or ObjectId or MasterFileGuid.
    ''' </summary>
    Property ObjectId As String


    ''' <summary>
    ''' Is the ObjectName form ObjectId or MasterFileGuid in PLM.
    ''' </summary>
    Property ObjectName As String


    ''' <summary>
    ''' Is the Object Type in ObjectCliName.eg. DB_STD_ITEM
    ''' </summary>
    Property ObjectTypeCLI As String

    ''' <summary>
    ''' Is the Object Type in ObjectCliName.eg. ItemRevision
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property ObjectTypeTC As String
        Get
            ' NameMapping translates the CLI type to its TC counterpart; an empty CLI type yields
            ' an empty result without a lookup.
            If Not String.IsNullOrEmpty(ObjectTypeCLI) Then Return NameMapping.DataSetTypes_MapTcCliName(ObjectTypeCLI, NameMapping.UGDataSetTypes_MapTcCli_Enum.Cli_To_Tc)
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Nullable, so "never set" is distinct from any character. TryParse sets it from the parsed
    ''' text.
    ''' </summary>
    Private SplitChar_lp As Char?
    Public Property SplitChar As Char
        Get
            ' Without an explicit value, the separator is recomputed on every read, so changing
            ' Item, Rev or ObjectId can change it.
            If SplitChar_lp.HasValue Then Return SplitChar_lp.Value
            Return SplitCharComputed()
        End Get
        Set(value As Char)
            SplitChar_lp = value
        End Set
    End Property

    Private Function SplitCharComputed() As Char
        ' Candidates are tried in order: "/", "@", then character codes 124 to 255. The first one
        ' absent from Item, Rev and ObjectId wins. Example: Item "A/B" gives "@". If every
        ' candidate is present, "/" is returned.
        Dim SplitCharChoices As New List(Of Char)
        'sort by likely future usage in name
        SplitCharChoices.Add("/"c)
        SplitCharChoices.Add("@"c)

        For i As Integer = 124 To 255
            SplitCharChoices.Add(Convert.ToChar(i))
        Next

        For Each SChar In SplitCharChoices
            If Not IsSplitCharInUse(SChar) Then
                Return SChar
            End If
        Next

        Return DefaultSplitChar_gcon
    End Function

    ''' <summary>
    ''' Item, Rev and ObjectId must not be Nothing here; the constructor sets them empty.
    ''' ObjectTypeCLI is not checked.
    ''' </summary>
    Private Function IsSplitCharInUse(candidateChar As Char) As Boolean
        Return Item.Contains(candidateChar) OrElse
            Rev.Contains(candidateChar) OrElse
            ObjectId.Contains(candidateChar)
    End Function

    ''' <summary>
    ''' Is the Item of IT in ObjectCliName.eg __PSCTS_1__4
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property IrName As String
        Get
            ' Uses SplitChar, while ItemRev always joins with "/".
            Return Item & SplitChar & Rev
        End Get
    End Property



    ''' <summary>
    ''' Is the Item of IT in ObjectCliName.eg @DB/__PSCTS_1__4
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property IrNameCLI As String
        Get
            ' Same shape as ToString's item-and-rev form, but it ignores the type and id.
            Return "@DB" & SplitChar & Item & SplitChar & Rev
        End Get
    End Property


    ''' <summary>
    ''' The string item+Rev in ObjectCliName.eg __PSCTS_1__4
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property ItemRev As String
        Get
            Return Item & "/" & Rev
        End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property ObjectCliName_FileSys As String
        Get
            ' For TC and NATIV names, Substring(4) removes "@DB" plus the separator. Other names
            ' keep the full string. Replace makes one pass, so "__" becomes "_" but "___" becomes
            ' "__". ToString is evaluated again in each branch, so the separator is recomputed
            ' each time.
            If MyAppl_Standards.ObjectData.Prop.IsIntegrationType(ToString) = IntegrationType_enum.TC Then
                Return Tools.JF_ToolsFile.FileNameRemoveForbiddenChars(ToString.Substring(4), "_").Replace("__", "_")
            ElseIf MyAppl_Standards.ObjectData.Prop.IsIntegrationType(ToString) = IntegrationType_enum.NATIV Then
                Return Tools.JF_ToolsFile.FileNameRemoveForbiddenChars(ToString.Substring(4), "_").Replace("__", "_")
            Else
                Return Tools.JF_ToolsFile.FileNameRemoveForbiddenChars(ToString, "_").Replace("__", "_")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Explode the CLIName into its 3 components Item and Revision and ObjCliName.
    ''' </summary>
    ''' <param name="CLIName_p">ObjectCliName_cls object from Request.GetCLIENTInfo_cls.Name.</param>
    ''' <returns>The ObjectCliName_cls.</returns>
    Public Shared Function Parse(CLIName_p As String) As ObjectCliName_cls
        Dim OutPutObject As ObjectCliName_cls
        Dim OutputObjectTmp As ObjectCliName_cls = Nothing
        ' Parse turns a failed TryParse into an ArgumentException that quotes the input.
        If TryParse(CLIName_p, OutputObjectTmp) Then
            OutPutObject = OutputObjectTmp
        Else
            Throw New ArgumentException(String.Format("The given CLIName:[{0}] could not be parsed.", CLIName_p))
        End If
        Return OutPutObject
    End Function

    Public Shared Function TryParse(CLIName_p As String, ByRef ObjectCliName_Obj_pr As ObjectCliName_cls) As Boolean
        ' The ByRef result is always a fresh object, even when False is returned.
        ObjectCliName_Obj_pr = New ObjectCliName_cls
        If String.IsNullOrEmpty(CLIName_p) Then Return False
        ' CHECKIN/CHANGESET/Bla/PSC_TS_1__4 vs @DB/__PSCTS_1__4
        If CLIName_p.Length > 4 Then
            ' Setting SplitChar fixes the separator, so ToString on the result reuses the parsed
            ' one.
            ObjectCliName_Obj_pr.SplitChar = CChar(CLIName_p.Substring(3, 1))
            Dim parts() As String = CLIName_p.Substring(4).Split(ObjectCliName_Obj_pr.SplitChar)

            ObjectCliName_Obj_pr.Item = ""
            ObjectCliName_Obj_pr.Rev = ""
            ObjectCliName_Obj_pr.ObjectName = ""
            If parts.Length > 0 Then
                ' StartsWith is a .NET call and stays case-sensitive despite Option Compare Text.
                ' Parts beyond the fourth are ignored, and the fourth serves as both ObjectId and
                ' ObjectName.
                If CLIName_p.StartsWith("@DB") Then
                    If parts.Length > 0 Then ObjectCliName_Obj_pr.Item = parts(0)
                    If parts.Length > 1 Then ObjectCliName_Obj_pr.Rev = parts(1)
                    If parts.Length > 2 Then ObjectCliName_Obj_pr.ObjectTypeCLI = parts(2)
                    If parts.Length > 3 Then
                        ObjectCliName_Obj_pr.ObjectId = parts(3)
                        ObjectCliName_Obj_pr.ObjectName = parts(3)
                    End If
                    Return True
                ElseIf CLIName_p.StartsWith(FsPreNameP1_gcon) Then
                    If parts.Length > 0 Then
                        ObjectCliName_Obj_pr.Item = parts(0)
                        If ObjectCliName_Obj_pr.Item <> "" Then ObjectCliName_Obj_pr.ObjectName = Tools.JF_ToolsFile.ParsePath_NE(ObjectCliName_Obj_pr.Item)
                    End If
                    If parts.Length > 1 Then ObjectCliName_Obj_pr.Rev = parts(1)
                    Return True
                End If
            End If
        End If
        ' Reached for names of four characters or fewer, or for any other prefix.
        Return False
    End Function

    Public Shared Function Build(ItemName As String, IrRev As String, Optional DataSetName As String = "", Optional DataSetType As String = "") As ObjectCliName_cls
        ' Because of VB string comparison, both "" and Nothing become "###UNK###". DataSetType
        ' must not be Nothing, since ToUpper is called on it.
        Return New ObjectCliName_cls With {
            .Item = If(ItemName = "", "###UNK###", ItemName),
            .Rev = If(IrRev = "", "###UNK###", IrRev),
            .ObjectId = DataSetName,
            .ObjectTypeCLI = NameMapping.DataSetTypes_MapTcCliName(DataSetType.ToUpper, NameMapping.UGDataSetTypes_MapTcCli_Enum.Tc_To_Cli)
        }
    End Function

    Public Shared Function ObjectCliName_gen(ItemName As String, IrRev As String, Optional DataSetName As String = "", Optional DataSetType As String = "") As String
        ' ToString runs on the built object, so the separator is computed from its parts.
        Return Build(ItemName, IrRev, DataSetName, DataSetType).ToString
    End Function

    Public Shared Function ObjectCliName_RebuildRefile_gen(IrNameRev As String, Optional DataSetName As String = "", Optional DataSetType As String = "") As String
        Dim Objname As String = ""
        Dim SplitChar As Char = DefaultSplitChar_gcon
        Dim SplitCharEsc As Char = "@"c

        ' More than one "/" means the name itself contains a "/". The last "/" becomes the escape
        ' character ("@", or "#" when "@" already occurs), and that character is then used as the
        ' separator. Example: "A/B/1" becomes "A/B@1", giving "@DB@A/B@1". "A/1" stays as it is
        ' and gives "@DB/A/1".
        If IrNameRev.Split(SplitChar).Length > 2 Then
            If IrNameRev.Contains(SplitCharEsc) Then SplitCharEsc = "#"c
            Dim chararray = IrNameRev.ToCharArray
            Dim SeparatorReplaced As Boolean = False
            IrNameRev = ""
            ' Scanning runs from the end, and SeparatorReplaced stops the replacement after the first hit.
            For i = chararray.Length - 1 To 0 Step -1
                If chararray(i) = SplitChar And Not SeparatorReplaced Then
                    IrNameRev = SplitCharEsc & IrNameRev
                    SeparatorReplaced = True
                Else
                    IrNameRev = chararray(i) & IrNameRev
                End If
            Next
            SplitChar = SplitCharEsc
        End If

        Objname = "@DB" & SplitChar & IrNameRev
        ' The type and dataset suffix is added only when both the dataset name and the type are
        ' non-empty.
        If DataSetName <> "" And DataSetType <> "" Then
            Objname = "@DB" & SplitChar & IrNameRev & SplitChar & NameMapping.DataSetTypes_MapTcCliName(DataSetType.ToUpper, NameMapping.UGDataSetTypes_MapTcCli_Enum.Tc_To_Cli) & SplitChar & DataSetName
        End If

        If CStr(SplitChar) <> "" Then
            Return Objname
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Candidates are checked in the order "/", "@", "#", "|", "$", and every branch exits, so the
    ''' loop body runs at most once. "$" is returned even if the name contains it. Example: "A/B@C"
    ''' gives "#".
    ''' </summary>
    Public Shared Function CLISeperatorGet(Name_p As String) As String
        Dim SplitChar As Char = DefaultSplitChar_gcon
        While Name_p.Contains(SplitChar)
            SplitChar = "@"c
            If Name_p.Contains(SplitChar) Then
                SplitChar = "#"c
                If Name_p.Contains(SplitChar) Then
                    SplitChar = "|"c
                    If Name_p.Contains(SplitChar) Then
                        SplitChar = "$"c
                        Exit While
                    Else
                        Exit While
                    End If
                Else
                    Exit While
                End If
            Else
                Exit While
            End If
        End While
        Return CStr(SplitChar)
    End Function

    Public Shared Function ObjectNameForPrint_gen(IrName As String, ObjectNameIn As String, Optional ObjectTypeIn As String = "") As String
        Dim OutputObjectName As String = ""
        Dim SplitChar As String = DefaultSplitChar_gcon
        ' Case-insensitive here, so "a/1" and "A/1" print once. Otherwise the name is appended
        ' after "/". Example: "A/1", "p.prt", type "T" gives "A/1/p.prt [" plus the mapped type
        ' and "]".
        If IrName = ObjectNameIn Then
            OutputObjectName = IrName
        Else
            OutputObjectName = IrName & SplitChar & ObjectNameIn
        End If
        If ObjectTypeIn <> "" Then
            OutputObjectName = OutputObjectName & " [" & NameMapping.DataSetTypes_MapTcCliName(ObjectTypeIn, NameMapping.UGDataSetTypes_MapTcCli_Enum.Tc_To_Cli) & "]"
        End If

        Return OutputObjectName
    End Function

#Region "IEquatable und GetHashcode"

    Public Overloads Function Equals(other As ObjectCliName_cls) As Boolean Implements IEquatable(Of ObjectCliName_cls).Equals
        If ReferenceEquals(Nothing, other) Then Return False
        If ReferenceEquals(Me, other) Then Return True
        ' Object.Equals on strings is ordinal and case-sensitive, so Option Compare Text does not
        ' apply. ObjectName and SplitChar are ignored, so objects that differ only in those are
        ' equal.
        Return Object.Equals(other.Item, Item) AndAlso
               Object.Equals(other.Rev, Rev) AndAlso
               Object.Equals(other.ObjectId, ObjectId) AndAlso
               Object.Equals(other.ObjectTypeCLI, ObjectTypeCLI)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then Return False
        If ReferenceEquals(Me, obj) Then Return True
        ' Requires the exact type, so an instance of a derived class never equals a base instance.
        If Not Object.Equals(obj.GetType, GetType(ObjectCliName_cls)) Then Return False
        Return Equals(DirectCast(obj, ObjectCliName_cls))
    End Function

    ''' <summary>
    ''' Hashes the same four fields as Equals, which keeps equal objects on equal hashes. Fields
    ''' that are Nothing are skipped.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim result As Int64 = 0
        AddHashCode(Item, result)
        AddHashCode(Rev, result)
        AddHashCode(ObjectId, result)
        AddHashCode(ObjectTypeCLI, result)
        ' The mask clears bit 31 as well, so the hash is never negative.
        Return CInt(result And &H7FFFFFFFL)
    End Function

    ''' <summary>
    ''' Causes an overflow-free addition of ofObject's hashcode to toHashCode.
    ''' </summary>
    Private Shared Sub AddHashCode(ofObject As Object, ByRef toHashCode As Int64)
        If ofObject Is Nothing Then Exit Sub   'Don't include null properties
        ' Int64 holds the multiply: a value up to &HFFFFFFFF times 397 fits. The mask then keeps
        ' the low 32 bits, which also clears the sign extension of a negative Int32 hash. Example:
        ' starting from 0 with hash h, the result is h And &HFFFFFFFF.
        toHashCode = ((toHashCode * 397) Xor ofObject.GetHashCode) And &HFFFFFFFFL
    End Sub

    ''' <summary>
    ''' Causes an overflow-free addition of ofObject's hashcode to toHashCode.
    ''' </summary>
    Private Shared Sub AddHashCode(Of T As Structure)(ofObject As T, ByRef toHashCode As Int64)
        ' A value type cannot be Nothing, so no null check precedes the same mixing step.
        toHashCode = ((toHashCode * 397) Xor ofObject.GetHashCode) And &HFFFFFFFFL
    End Sub

#End Region

End Class


<Serializable>
Public Class PostAction_cls
    Public Sub New()
        ObjectNameForOutput = ""
        ' The list starts empty, so callers can add updates without checking for Nothing.
        ObjectDataToUpdate = New List(Of ObjectDataToUpdate_cls)
        ResetToDefaultValues()
    End Sub
    Public Sub New(ObjectTableID_p As Guid, ObjectNameForOutput_p As String, PostAction_p As PostActionEnum)
        ' Chaining runs the defaults first, and then the given values overwrite PostAction and the
        ' name.
        Me.New()
        Me.ObjectTableID = ObjectTableID_p
        Me.PostAction = PostAction_p
        Me.ObjectNameForOutput = ObjectNameForOutput_p
    End Sub

    Public Sub ResetToDefaultValues()
        ' Only PostAction is reset. The name, table id and update list keep their values.
        PostAction = PostActionEnum.UnKnown
    End Sub

    Public Property PostAction As PostActionEnum

    Public Property ObjectNameForOutput As String

    Public Property ObjectTableID As Guid

    Public Property ObjectDataToUpdate As List(Of ObjectDataToUpdate_cls)

End Class


<Serializable>
Public Class ObjectDataToUpdate_cls
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Pairs a column name with its new value. The value is not checked against the column.
    ''' </summary>
    Public Sub New(SQLColumnName_p As String, Value_p As Object)
        SQLColumnName = SQLColumnName_p
        Value = Value_p
    End Sub

    ''' <summary>
    ''' Defaults to empty rather than Nothing, while Value starts as Nothing.
    ''' </summary>
    Public Property SQLColumnName As String = ""

    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal value As Object)
            _Value = value
        End Set
    End Property
    Private _Value As Object = Nothing


End Class
