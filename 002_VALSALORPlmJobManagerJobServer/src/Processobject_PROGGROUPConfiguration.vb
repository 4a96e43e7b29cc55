' Provides property-grid editors and serializable settings for rewriting strings and for deriving
' and colouring result columns. PropertyGitterVar_Selector_cls offers a drop-down of
' "#PropertyName#" tokens read from the shared ObjectType, which must be set before the grid
' edits. The three modal collection editors clone the current value, open a JFCollectionEditorForm
' on the clone, and on OK build a fresh collection from the edited list; otherwise they return the
' original value. ReplacingRules_cls and CustomVariables_cls pass a string through each item in
' list order, each item's output becoming the next item's input. ColumnDefinition and
' ColumnDefinitionCellFormat turn user settings into regular expressions, built lazily and cached,
' with every setter the build reads clearing the matching cache.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports VALSALOR.Tools.OrderedPropertyGrid


''' <summary>
''' Drop-down editor that lets the user pick one property of ObjectType as a token, e.g. a property
''' Name becomes "#Name#".
''' </summary>
Public Class PropertyGitterVar_Selector_cls : Inherits UITypeEditor

    ''' <summary>
    ''' Captured in EditValue so that the selection handler can close the drop-down opened by the
    ''' same call.
    ''' </summary>
    Private _editorService As IWindowsFormsEditorService

    ''' <summary>
    ''' Shared by every instance of the editor in the process; while it is Nothing, GetEditStyle
    ''' offers no button and EditValue returns the value unchanged.
    ''' </summary>
    Public Shared Property ObjectType As Type = Nothing

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) _
        As UITypeEditorEditStyle
        ' No drop-down button is shown until a type has been assigned.
        If ObjectType Is Nothing Then Return UITypeEditorEditStyle.None
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
        ByVal provider As IServiceProvider, _
        ByVal value As Object) As Object

        ' DirectCast yields Nothing if the provider has no such service; DropDownControl then
        ' throws inside the Try below, and the old value is returned.
        _editorService = _
            DirectCast(provider.GetService( _
                GetType(IWindowsFormsEditorService)),  _
                IWindowsFormsEditorService)

        ' Checked again because the shared type can change between GetEditStyle and EditValue.
        If ObjectType Is Nothing Then Return value

        Try
            Dim lstbox As System.Windows.Forms.ListBox = _
                New System.Windows.Forms.ListBox

            lstbox.SelectionMode = SelectionMode.One
            ' Closing on selection change makes a single click both pick the token and end the
            ' drop-down.
            AddHandler lstbox.SelectedValueChanged, _
                AddressOf OnListBoxSelectedValueChanged

            Dim pinfo As System.Reflection.PropertyInfo
            ' Public properties of the type, each listed once as "#Name#".
            For Each pinfo In ObjectType.GetProperties
                ' The per-item Try keeps one failing property from aborting the whole list.
                Try
                    Dim val As String = String.Format("#{0}#", pinfo.Name)

                    Dim ix As Integer = lstbox.Items.Add(val)

                    ' String.Equals(Object) is true only when value is a String with exactly the
                    ' same text, so "#Name#" preselects but "#name#" or a non-string value does
                    ' not.
                    If val.Equals(value) Then
                        lstbox.SelectedIndex = ix
                    End If
                Catch ex As Exception

                End Try

            Next

            ' Blocks until the drop-down closes, either by the selection handler or by the user
            ' dismissing it.
            _editorService.DropDownControl(lstbox)
            ' Dismissing without a selection keeps the current value.
            If lstbox.SelectedItem Is Nothing Then
                Return value
            End If
            ' Returns the chosen token string, e.g. "#Name#".
            Return lstbox.SelectedItem
        Catch ex As Exception
            Return value
        End Try

    End Function

    Private Sub OnListBoxSelectedValueChanged( _
                 ByVal sender As Object, _
                 ByVal e As System.EventArgs)

        _editorService.CloseDropDown()
    End Sub


End Class ' PropertyGitterVar_Selector_cls

''' <summary>
''' Modal editor for a ReplacingRules_cls property, edited as a list of ReplacingRule_cls in a
''' JFCollectionEditorForm.
''' </summary>
Public Class ReplacingRulesEditor : Inherits System.Drawing.Design.UITypeEditor

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim returnvar As New ReplacingRules_cls

        ' Working on a clone means that cancelling, or edits abandoned in the form, never touch
        ' the object held by the grid.
        Dim originvar = CType(VALSALOR.Tools.JF_Tools.CloneObject(value), ReplacingRules_cls)

        Dim EditorForm As New JFCollectionEditor.JFCollectionEditorForm

        ' Hands the clone's rule list to the form with the file extension ".xml".
        EditorForm.JFCollectionEditorInitialize(Of ReplacingRule_cls)(originvar.Rules, ".xml", Nothing, "", True, True, False)
        EditorForm.Text = "Setup - Replacing Rules"

        ' On OK the result is a new ReplacingRules_cls filled from the list the form returns, not
        ' the clone.
        If EditorForm.ShowDialog() = DialogResult.OK Then
            Dim dummyvar = CType(EditorForm.ValueGet(), System.Collections.Generic.List(Of ReplacingRule_cls))
            returnvar.Rules.AddRange(dummyvar)
        Else
            ' On cancel the original reference goes back unchanged.
            returnvar = CType(value, ReplacingRules_cls)
        End If

        ' The form is disposed on both paths, after its value has been read.
        EditorForm.Dispose()


        ' The base UITypeEditor.EditValue returns the value it is given, so this returns
        ' returnvar.
        Return MyBase.EditValue(context, provider, returnvar)
    End Function

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        ' Modal style gives the grid an ellipsis button that calls EditValue.
        Return System.Drawing.Design.UITypeEditorEditStyle.Modal
    End Function
End Class ' ReplacingRulesEditor

<Serializable()>
Public Class CustomVariables_cls
    ''' <summary>
    ''' Applied in list order by CustomVarReplace; an empty list leaves input untouched.
    ''' </summary>
    Property Variables As System.Collections.Generic.List(Of CustomVariable_cls) = New System.Collections.Generic.List(Of CustomVariable_cls)

    Public Overrides Function ToString() As String
        ' Summary text shown for the collection, e.g. "3 Custom Variables defined".
        Return String.Format("{0} Custom Variables defined", Variables.Count)
    End Function

    ''' <summary>
    ''' Each variable receives the output of the previous one; Object_p is passed unchanged to every
    ''' variable.
    ''' </summary>
    Function CustomVarReplace(ByVal Input_p As String, ByVal Object_p As Object) As String
        Dim sReturn As String = Input_p

        For Each rExecute In Variables
            sReturn = rExecute.CustomVarReplace(sReturn, Object_p)
        Next

        Return sReturn
    End Function
End Class ' CustomVariables_cls

<Serializable()>
Public Class ReplacingRules_cls
    ''' <summary>
    ''' Order is significant because ReplaceExecute chains the rules.
    ''' </summary>
    Property Rules As System.Collections.Generic.List(Of ReplacingRule_cls) = New System.Collections.Generic.List(Of ReplacingRule_cls)

    ''' <summary>
    ''' Each rule works on the previous rule's output. With rules A-&gt;B then B-&gt;C, "4711/A"
    ''' becomes "4711/B" and then "4711/C"; in reverse order B-&gt;C finds nothing and A-&gt;B gives
    ''' "4711/B". An empty list returns the input.
    ''' </summary>
    Function ReplaceExecute(ByVal Input_p As String) As String
        Dim sReturn As String = Input_p

        For Each rExecute In Rules
            sReturn = rExecute.ReplaceExecute(sReturn)
        Next

        Return sReturn
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0} Replacing Rules defined", Rules.Count)
    End Function

End Class ' ReplacingRules_cls

<Serializable()>
Public Class ReplacingRule_cls
    ''' <summary>
    ''' Shared category so the four rule properties appear in one group of the grid.
    ''' </summary>
    Const Cat01 As String = "Replacing Rule"

    <Category(Cat01),
        DisplayName("01 - Rule Name"),
        PropertyOrder(10),
        Description("defines the name of the replacing rule")>
    Property Name As String = ""

    <Category(Cat01),
        DisplayName("02 - Rule Type"),
        PropertyOrder(20),
        Description("defines the type of this replacing rule" & vbCrLf &
                    "String_Replace: replaces the search string with the replace string" & vbCrLf &
                    "                Example:" & vbCrLf &
                    "                Input..: 4711/A" & vbCrLf &
                    "                Search.: A" & vbCrLf &
                    "                Replace: B" & vbCrLf &
                    "                Output.: 4711/B" & vbCrLf &
                    "RegEx_Replace.: replaces the search string with the replace string with regular expressions" & vbCrLf &
                    "                Example:" & vbCrLf &
                    "                Input..: 4711/A" & vbCrLf &
                    "                Search.: (.*)/(.*)" & vbCrLf &
                    "                Replace: Item $1 Rev $2" & vbCrLf &
                    "                Output.: Item 4711 Rev A")>
    Property [Type] As ReplacingRuleType = ReplacingRuleType.String_Replace

    <Category(Cat01),
        DisplayName("03 - Search"),
        PropertyOrder(30),
        Description("defines the searched text" & vbCrLf &
                    "for type String_Replace -> searched text should be a string" & vbCrLf &
                    "               Example:" & vbCrLf &
                    "               Input..: 4711/A" & vbCrLf &
                    "               Search.: A" & vbCrLf &
                    "               Replace: B" & vbCrLf &
                    "               Output.: 4711/B" & vbCrLf &
                    "for type RegEx_Replace  -> searched text should be regular expression" & vbCrLf &
                    "               Example:" & vbCrLf &
                    "               Input..: 4711/A" & vbCrLf &
                    "               Search.: (.*)/(.*)" & vbCrLf &
                    "               Replace: Item $1 Rev $2" & vbCrLf &
                    "               Output.: Item 4711 Rev A")>
    Property Search As String = ""

    <Category(Cat01),
        DisplayName("04 - Replace"),
        PropertyOrder(40),
        Description("defines the replacing text" & vbCrLf &
                    "for type String_Replace -> replacing text should be a string" & vbCrLf &
                    "              Example:" & vbCrLf &
                    "              Input..: 4711/A" & vbCrLf &
                    "              Search.: A" & vbCrLf &
                    "              Replace: B" & vbCrLf &
                    "              Output.: 4711/B" & vbCrLf &
                    "for type RegEx_Replace  -> you can define reg ex variables with $1...n" & vbCrLf &
                    "              Example:" & vbCrLf &
                    "              Input..: 4711/A" & vbCrLf &
                    "              Search.: (.*)/(.*)" & vbCrLf &
                    "              Replace: Item $1 Rev $2" & vbCrLf &
                    "              Output.: Item 4711 Rev A")>
    Property Replace As String = ""

    ''' <summary>
    ''' Applies this rule once to the input; types other than the two handled cases return the input
    ''' unchanged.
    ''' </summary>
    Function ReplaceExecute(ByVal Input_p As String) As String
        Dim sReturn As String = Input_p

        Select Case [Type]
            Case ReplacingRuleType.String_Replace
                ' String.Replace is ordinal and case-sensitive. An empty or Nothing Search, on
                ' which it throws, leaves the input unchanged; Search defaults to "". A Nothing
                ' Replace removes each match.
                If Search <> "" Then sReturn = sReturn.Replace(Search, Replace)
            Case ReplacingRuleType.RegEx_Replace
                ' Regex.Replace replaces every match and is case-sensitive by default. "4711/A"
                ' with "(.*)/(.*)" and "Item $1 Rev $2" gives "Item 4711 Rev A", because the
                ' pattern needs a "/" and so cannot also match the empty end. An invalid or
                ' Nothing Search throws to the caller.
                sReturn = System.Text.RegularExpressions.Regex.Replace(sReturn, Search, Replace)
        End Select

        Return sReturn
    End Function  ' End Function ReplaceExecute(Input_p As String) As String

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class ' ReplacingRule_cls

Namespace ProcessGroupConfig
    ''' <summary>
    ''' Constants and shared settings passed to the collection editors below.
    ''' </summary>
    Public Class CollectionEditorConsts
        ''' <summary>
        ''' File extensions for saved sets of process states, result columns and object types
        ''' respectively.
        ''' </summary>
        Public Const procStatExtention_E = ".jsProcStatusDef"
        Public Const resColDefExtention_E = ".jsProcResultColDef"
        Public Const ObjectTypeDefExtention_E = ".jsObjectTypeDef"


        ''' <summary>
        ''' Shared default directory for the collection editors; it stays "" until assigned.
        ''' </summary>
        Public Shared CollectionEditorDefaultSettingsDir_DP As String = ""

    End Class
    ''' <summary>
    ''' Describes one derived result column, taking the text of a source column and reducing it with
    ''' a regular expression built from SearchPattern and Replacement.
    ''' </summary>
    <Serializable(),
            TypeConverter(GetType(VALSALOR.Tools.OrderedPropertyGrid.PropertySorter))>
    Public Class ColumnDefinition

        Public Enum ColumnTypes
            StringType
            IntegerType
            DecimalType
        End Enum

        Enum ColumnMatchingPatternType
            ''' <summary>
            ''' Match the description, add result to column
            ''' </summary>
            ResultCategoryMatch
            ''' <summary>
            ''' Replace matched content with regex replace
            ''' </summary>
            RegularExpression
        End Enum

        ''' <summary>
        ''' MatchingPatternType is assigned while its backing field still holds the default
        ''' ResultCategoryMatch, so the conversion in its setter cannot fire here. SearchPattern is
        ''' "" as well.
        ''' </summary>
        Public Sub New()
            ' Default source column with a short header, so a new definition starts as
            ' "[ProcessResultMsg] -> [P.Res.]".
            SourceColumnKey = "ProcessResultMsg"
            ColumnHeader = "P.Res."
            MatchingPatternType = ColumnMatchingPatternType.ResultCategoryMatch
            MatchCaseSensitive = False
            SearchPattern = ""
            Replacement = ""
            ' Each column starts with its own empty format list.
            CellFormats = New ColumnDefinitionCellFormats
            ColumnType = ColumnTypes.StringType
            Activ = True
        End Sub

        <PropertyOrder(10),
            Category("Column Properties"),
            Description("The Key of the source column" + vbCrLf +
                        "#Doc: Col1: ProcessResultMsg Col2: ProcessResultExtendedData")>
        Public Property SourceColumnKey As String

        <PropertyOrder(11),
            Category("Column Properties"),
            Description("is Activ")>
        Public Property Activ As Boolean

        <PropertyOrder(12),
            Category("Column Properties"),
            Description("The header caption of the new column")>
        Public Property ColumnHeader As String

        <PropertyOrder(13),
            Category("Column Properties"),
            Description("The type of the column")>
        Public Property ColumnType As ColumnTypes

        ''' <summary>
        ''' Switching from ResultCategoryMatch to RegularExpression carries the old behaviour over.
        ''' SearchPattern "Err" becomes ".*\[Err:(?&lt;result&gt;.*?)\].*" and Replacement becomes
        ''' "${result}". Switching back does not undo this, and the conversion runs only if
        ''' SearchPattern is already set, so the order in which properties are assigned matters.
        ''' </summary>
        <PropertyOrder(15),
            Category("Content Settings"),
            Description("Select the ContentMatchingPattern Type to be used.")>
        Property MatchingPatternType As ColumnMatchingPatternType
            Get
                Return MatchingPatternType_lp
            End Get
            Set(ByVal value As ColumnMatchingPatternType)
                ' The derived values are read before MatchingPatternType_lp is changed, so they
                ' are still built for ResultCategoryMatch.
                If MatchingPatternType_lp = ColumnMatchingPatternType.ResultCategoryMatch AndAlso
                                                                value = ColumnMatchingPatternType.RegularExpression AndAlso
                                                                Not String.IsNullOrEmpty(SearchPattern) Then
                    ' If we convert from Substring to RegEx, tranlsation
                    ' is possible, wildcards not.
                    SearchPattern = ResultingRegExPattern
                    Replacement = ResultingReplacement
                End If
                ' Reset the cache for rebuilding with the next access
                resultingRegExPatternCache = Nothing
                resultingReplacementCache = Nothing
                MatchingPatternType_lp = value
            End Set
        End Property
        Private MatchingPatternType_lp As ColumnMatchingPatternType

        ''' <summary>
        ''' Not read by either build function, so it does not alter the resulting pattern or
        ''' replacement.
        ''' </summary>
        <PropertyOrder(16),
            Category("Content Settings"),
            Description("If true, the matching will be done respecting the case sesitivity.")>
        Property MatchCaseSensitive As Boolean

        ''' <summary>
        ''' Only the pattern cache is cleared, because BuildReplacement never reads SearchPattern.
        ''' </summary>
        <PropertyOrder(30),
            Category("Content Settings"),
            Description("Regular expression which will be applied to the content of the source column cell")>
        Property SearchPattern As String
            Get
                Return SearchPattern_lp
            End Get
            Set(ByVal value As String)
                ' Reset the cache for rebuilding with the next access
                resultingRegExPatternCache = Nothing
                SearchPattern_lp = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as String.Empty, so the conversion check in MatchingPatternType sees an empty
        ''' pattern until one is set.
        ''' </summary>
        Dim SearchPattern_lp As String = String.Empty

        ''' <summary>
        ''' Only the replacement cache is cleared, because BuildRegExPattern never reads
        ''' Replacement.
        ''' </summary>
        <PropertyOrder(40),
            Category("Content Settings"),
            Description("Template for the new cells content containing replacement patterns from the RegEx")>
        Property Replacement As String
            Get
                Return Replacement_lp
            End Get
            Set(ByVal value As String)
                ' Reset the cache for rebuilding with the next access
                resultingReplacementCache = Nothing
                Replacement_lp = value
            End Set
        End Property
        Dim Replacement_lp As String = String.Empty

        ''' <summary>
        ''' Built on first read and reused until a setter clears the cache; Nothing means not yet
        ''' built. XmlIgnore keeps this derived value out of the serialized XML.
        ''' </summary>
        <PropertyOrder(44),
            Category("Content Settings"),
            Description("Regular expression which will be applied to the content of the source column cell."),
            Xml.Serialization.XmlIgnore>
        ReadOnly Property ResultingRegExPattern As String
            Get
                If resultingRegExPatternCache Is Nothing Then
                    resultingRegExPatternCache = BuildRegExPattern()
                End If
                Return resultingRegExPatternCache
            End Get
        End Property
        Private resultingRegExPatternCache As String = Nothing

        ''' <summary>
        ''' For ResultCategoryMatch the search text is escaped, wildcards included, and placed
        ''' inside "[name:" ... "]". For "x [Err:disk full] y" and name "Err", the group result
        ''' captures "disk full". RegularExpression passes the pattern through, and any other type
        ''' gives "".
        ''' </summary>
        Private Function BuildRegExPattern() As String
            Select Case MatchingPatternType
                Case ColumnMatchingPatternType.ResultCategoryMatch
                    Return ".*\[" & ColumnDefinitionCellFormat.EscapeRegExControlChars(SearchPattern, True) & ":(?<result>.*?)\].*"
                Case ColumnMatchingPatternType.RegularExpression
                    Return SearchPattern
                Case Else
                    Return String.Empty
            End Select
        End Function 'BuildRegExPattern

        ''' <summary>
        ''' Cached like ResultingRegExPattern and cleared by the MatchingPatternType and Replacement
        ''' setters.
        ''' </summary>
        <PropertyOrder(46),
            Category("Content Settings"),
            Description("Template for the new cells content containing replacement patterns from the RegEx."),
            Xml.Serialization.XmlIgnore>
        ReadOnly Property ResultingReplacement As String
            Get
                If resultingReplacementCache Is Nothing Then
                    resultingReplacementCache = BuildReplacement()
                End If
                Return resultingReplacementCache
            End Get
        End Property
        Private resultingReplacementCache As String = Nothing


        ''' <summary>
        ''' ResultCategoryMatch always yields "${result}", the named group that BuildRegExPattern
        ''' puts in its pattern. RegularExpression uses Replacement as typed.
        ''' </summary>
        Private Function BuildReplacement() As String
            Select Case MatchingPatternType
                Case ColumnMatchingPatternType.ResultCategoryMatch
                    Return "${result}"
                Case ColumnMatchingPatternType.RegularExpression
                    Return Replacement
                Case Else
                    Return String.Empty
            End Select
        End Function 'BuildReplacement

        <PropertyOrder(50),
            Category("Formatting"),
            Description("Format definitions for the cells based on the content")>
        Property CellFormats As ColumnDefinitionCellFormats

        ''' <summary>
        ''' With the defaults this gives "[ProcessResultMsg] -&gt; [P.Res.]".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("[{0}] -> [{1}]", SourceColumnKey, ColumnHeader)
        End Function

    End Class     ' End Class ColumnDefinition


    ''' <summary>
    ''' Modal editor for a ColumnDefinitions property, edited in a JFCollectionEditorForm with the
    ''' result-column extension and the shared default directory.
    ''' </summary>
    Public Class ResultColumnDefinitions_Editor_cls : Inherits System.Drawing.Design.UITypeEditor

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Dim returnvar As New ColumnDefinitions

            ' The clone is cast to List(Of ColumnDefinition), which works because
            ' ColumnDefinitions inherits that list.
            Dim originvar = CType(VALSALOR.Tools.JF_Tools.CloneObject(value), List(Of ColumnDefinition))

            Dim EditorForm As New JFCollectionEditor.JFCollectionEditorForm

            EditorForm.JFCollectionEditorInitialize(Of ColumnDefinition)(originvar, CollectionEditorConsts.resColDefExtention_E, CollectionEditorConsts.CollectionEditorDefaultSettingsDir_DP, "", False, False, False)
            ' The form returns a plain List(Of ColumnDefinition), which cannot be cast to the
            ' derived ColumnDefinitions, so its items are copied into a new instance.
            If EditorForm.ShowDialog() = DialogResult.OK Then
                Dim dummyvar = CType(EditorForm.ValueGet(), System.Collections.Generic.List(Of ColumnDefinition))
                For Each itm In dummyvar
                    returnvar.Add(itm)
                Next
            Else
                ' On cancel the original reference goes back unchanged.
                returnvar = CType(value, ColumnDefinitions)
            End If

            EditorForm.Dispose()


            ' The base implementation returns returnvar unchanged.
            Return MyBase.EditValue(context, provider, returnvar)
        End Function

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal
        End Function
    End Class ' ResultColumnDefinitions_Editor_cls

    ''' <summary>
    ''' Provides configurable formatting rules for the result data cells
    ''' </summary>
    <Serializable()>
    Public Class ColumnDefinitionCellFormats
        Inherits List(Of ColumnDefinitionCellFormat)

    End Class    ' End Class ColumnDefinitionCellFormats


    ''' <summary>
    ''' Provides configurable formatting rules for the result data cells
    ''' </summary>
    <Serializable(),
            TypeConverter(GetType(VALSALOR.Tools.OrderedPropertyGrid.PropertySorter))>
    Public Class ColumnDefinitionCellFormat

        ''' <summary>
        ''' Holds the possible matchting patterns for the applied cell formats.
        ''' </summary>
        Public Enum CellFormatPatternType
            ''' <summary>
            ''' The simplyfied constant substring
            ''' </summary>
            Substring
            ''' <summary>
            ''' The simplified pattern with wildcards
            ''' </summary>
            Wildcard
            ''' <summary>
            ''' The regular expression
            ''' </summary>
            RegularExpression
        End Enum

        ''' <summary>
        ''' A new format colours any cell containing "OK", matched without case sensitivity, black
        ''' on light green; its pattern builds to ".*OK.*".
        ''' </summary>
        Public Sub New()
            MatchingPatternType = CellFormatPatternType.Substring
            MatchCaseSensitive = False
            ContentMatchingPattern = "OK"
            ForegroundColor = Color.Black
            BackgroundColor = Color.LightGreen
        End Sub ' New

        ''' <summary>
        ''' Clearing the cache makes the next read of ResultingRegExPattern rebuild for the new
        ''' type.
        ''' </summary>
        <PropertyOrder(5),
            Category("Content Matching"),
            Description("Select the ContentMatchingPattern Type to be used.")>
        Property MatchingPatternType As CellFormatPatternType
            Get
                Return MatchingPatternType_lp
            End Get
            Set(ByVal value As CellFormatPatternType)
                ' Reset the cache for rebuilding with the next access
                resultingRegExPatternCache = Nothing
                MatchingPatternType_lp = value
            End Set
        End Property
        Private MatchingPatternType_lp As CellFormatPatternType

        ''' <summary>
        ''' Not part of BuildRegExPattern, so it does not change ResultingRegExPattern.
        ''' </summary>
        <PropertyOrder(6),
            Category("Content Matching"),
            Description("If true, the matching will be done respecting the case sesitivity.")>
        Property MatchCaseSensitive As Boolean

        ''' <summary>
        ''' The meaning of the text depends on MatchingPatternType; changing it clears the cached
        ''' pattern.
        ''' </summary>
        <PropertyOrder(10),
            Category("Content Matching"),
            Description("Substring, Wildcard or Regular expression which will be matched to the cells text. The format will be applied if the pattern matches.")>
        Property ContentMatchingPattern As String
            Get
                Return ContentMatchingPattern_lp
            End Get
            Set(ByVal value As String)
                ' Reset the cache for rebuilding with the next access
                resultingRegExPatternCache = Nothing
                ContentMatchingPattern_lp = value
            End Set
        End Property
        Dim ContentMatchingPattern_lp As String

        ''' <summary>
        ''' Built on first read and reused until MatchingPatternType or ContentMatchingPattern
        ''' changes; XmlIgnore keeps it out of the XML.
        ''' </summary>
        <PropertyOrder(15),
            Category("Content Matching"),
            Description("The regular expression which will be finally used for the pattern matching."),
            Xml.Serialization.XmlIgnore>
        ReadOnly Property ResultingRegExPattern As String
            Get
                If resultingRegExPatternCache Is Nothing Then
                    resultingRegExPatternCache = BuildRegExPattern()
                End If
                Return resultingRegExPatternCache
            End Get
        End Property
        Private resultingRegExPatternCache As String = Nothing

        ''' <summary>
        ''' Translates the user pattern into one regular expression; a type outside the three cases
        ''' yields an empty string.
        ''' </summary>
        Private Function BuildRegExPattern() As String
            Dim R As New System.Text.StringBuilder

            Select Case MatchingPatternType
                Case CellFormatPatternType.Substring
                    ' Match any text which contains the given substring
                    R.Append(".*").Append(EscapeRegExControlChars(ContentMatchingPattern, True)).Append(".*")

                Case CellFormatPatternType.Wildcard
                    ' Replace wildcards '*' and '?' with their
                    ' RegEx equivalents
                    R.Append(EscapeRegExControlChars(ContentMatchingPattern, False)).Replace("*", ".*").Replace("?", ".")

                Case CellFormatPatternType.RegularExpression
                    ' CaseSensitive is a property of the RegEx, outsourced
                    ' to be evaluated in the using function
                    R.Append(ContentMatchingPattern)

            End Select

            ' Example for Substring "a.b": ".*a\.b.*".
            Return R.ToString()
        End Function  ' End Function BuildRegExPattern

        ''' <summary>
        ''' Replaces all RegEx  control characters with their proper replacement to avoid RegEx syntax errors.
        ''' </summary>
        ''' <param name="input">the input string</param>
        ''' <returns>the output string</returns>
        Friend Shared Function EscapeRegExControlChars(ByVal input As String, Optional ByVal includingWildcards As Boolean = False) As String
            ' Twice the input length is the worst case, where each character gets one backslash. A
            ' Nothing input throws at input.Length.
            Dim R As New System.Text.StringBuilder(input.Length * 2)
            R.Append(input)

            ' The backslash is doubled first. Otherwise the backslashes added by the later
            ' replacements would be doubled again, e.g. "(" must end as "\(" and not "\\(". "a(b)"
            ' becomes "a\(b\)".
            R = R.Replace("\", "\\").Replace("^", "\^").Replace("$", "\$").Replace("(", "\(").Replace(")", "\)") _
            .Replace("[", "\[").Replace("]", "\]").Replace("{", "\{").Replace("}", "\}").Replace("|", "\|") _
            .Replace(".", "\.").Replace(",", "\,").Replace("+", "\+").Replace("-", "\-")

            ' Wildcard mode passes False so that "*" and "?" survive for expansion; Substring and
            ' ResultCategoryMatch pass True so they match literally.
            If includingWildcards Then
                R = R.Replace("*", "\*").Replace("?", "\?")
            End If

            Return R.ToString()
        End Function '  Friend Shared Function EscapeRegExControlChars (ByVal input As String, Optional ByVal includingWildcards As Boolean = False) As String


        ''' <summary>
        ''' The Color value is not written to XML; it is persisted through ForegroundColorHtml
        ''' instead.
        ''' </summary>
        <PropertyOrder(20),
            Category("Cell Format"),
            Description("The foreground color of this format definition."),
            Xml.Serialization.XmlIgnore> _
        Public Property ForegroundColor As System.Drawing.Color

        ''' <summary>
        ''' Persisted through BackgroundColorHtml for the same reason.
        ''' </summary>
        <PropertyOrder(30),
            Category("Cell Format"),
            Description("The background color of this format definition."),
            Xml.Serialization.XmlIgnore> _
        Public Property BackgroundColor As System.Drawing.Color


        ''' <summary>
        ''' Hidden from the grid and persisted in place of ForegroundColor, as the HTML colour text
        ''' from ColorTranslator. A string FromHtml cannot parse makes the setter throw.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),
            Browsable(False)> _
        Public Property ForegroundColorHtml As String
            Get
                Return System.Drawing.ColorTranslator.ToHtml(ForegroundColor)
            End Get
            Set(ByVal value As String)
                ForegroundColor = System.Drawing.ColorTranslator.FromHtml(value)
            End Set
        End Property

        ''' <summary>
        ''' Same round trip as ForegroundColorHtml, for the background colour.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced),
            Browsable(False)> _
        Public Property BackgroundColorHtml As String
            Get
                Return System.Drawing.ColorTranslator.ToHtml(BackgroundColor)
            End Get
            Set(ByVal value As String)
                BackgroundColor = System.Drawing.ColorTranslator.FromHtml(value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' With the defaults this gives "[OK] = Black on LightGreen".
            Return String.Format("[{0}] = {1} on {2}", ContentMatchingPattern, ForegroundColor.Name, BackgroundColor.Name)
        End Function

    End Class '  End Class ColumnDefinitionCellFormat

#Region "Vorlage"
    ''' <summary>
    ''' Holds a list of <see cref="ColumnDefinition"/> definitions.
    ''' </summary>
    <Serializable()>
    Public Class ColumnDefinitions
        Inherits List(Of ColumnDefinition)

        ''' <summary>
        ''' Initializes an empty <see cref="ColumnDefinitions" />
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

    End Class

#End Region

End Namespace
Namespace ProcessGroupConfig

#Region "Editors"

    ''' <summary>
    ''' Modal editor for a ProcStates property, edited in a JFCollectionEditorForm with the
    ''' process-state extension and the shared default directory.
    ''' </summary>
    Public Class ProcStateDefinitions_Editor_cls : Inherits System.Drawing.Design.UITypeEditor

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Dim returnvar As New VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates

            ' Working on a clone keeps the object held by the grid untouched until OK.
            Dim originvar = CType(VALSALOR.Tools.JF_Tools.CloneObject(value), Global.System.Collections.Generic.List(Of VALSALOR.PlmJobManager.JobServer.ProcessState.ProcState))

            Dim EditorForm As New JFCollectionEditor.JFCollectionEditorForm

            EditorForm.JFCollectionEditorInitialize(Of VALSALOR.PlmJobManager.JobServer.ProcessState.ProcState)(originvar, CollectionEditorConsts.procStatExtention_E, CollectionEditorConsts.CollectionEditorDefaultSettingsDir_DP, "", False, False, False)
            ' The returned plain list is copied item by item into a new ProcStates, so the
            ' property receives its declared type.
            If EditorForm.ShowDialog() = DialogResult.OK Then
                Dim dummyvar = CType(EditorForm.ValueGet(), System.Collections.Generic.List(Of VALSALOR.PlmJobManager.JobServer.ProcessState.ProcState))
                For Each itm In dummyvar
                    returnvar.Add(itm)
                Next
            Else
                ' On cancel the original reference goes back unchanged.
                returnvar = CType(value, VALSALOR.PlmJobManager.JobServer.ProcessState.ProcStates)
            End If

            EditorForm.Dispose()


            ' The base implementation returns returnvar unchanged.
            Return MyBase.EditValue(context, provider, returnvar)
        End Function

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal
        End Function
    End Class ' ProcStateDefinitions_Editor_cls

#End Region

End Namespace
