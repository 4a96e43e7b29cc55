' Models named process states, the colours used to draw them, and ordered lists of them for edit
' and filter views. A ProcState holds a name, a description, an active flag and optional custom
' colours. Its kind is partly derived from the name, so separator and wildcard names change how it
' is shown and compared. ProcStateColors picks a ColorDefinition by name prefix or suffix, applies
' separator and custom overrides, and derives a readable text colour when none is set. ProcStates
' fills lists that drop inactive states, replace same-named states in place and never stack two
' separators.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing
Imports System.Xml.Serialization
Imports VALSALOR.Tools.OrderedPropertyGrid


Namespace ProcessState

	' !!!! ProcState instances has to be immutable because of Service Usage
	''' <summary>
	''' ProcState instances has to be immutable because of Service Usage
	''' </summary>
	<Serializable()> _
	<TypeConverter(GetType(PropertySorter))> _
	Public Class ProcState
		Implements IEquatable(Of ProcState)


		''' <summary>
		''' The Name setter normalizes every separator's name to this value, so TryGet with it
		''' returns the first separator in a list.
		''' </summary>
		Public Const SeaparatorName As String = "- - - - - - - -"
		Private Const SeaparatorDisplayName As String = "---------------------------------------"

		Private name_lp As String
		Private description_lp As String
		''' <summary>
		''' Stored kind; the ProcStateKind getter may report QueryOnly instead, depending on the
		''' name.
		''' </summary>
		Private _procStateKindLp As ProcStateKind
		''' <summary>
		''' States start active; AddProcStates skips inactive ones, so a state with Active False
		''' never enters a ProcStates list that way.
		''' </summary>
		Private isActive_lp As Boolean = True

		''' <summary>
		''' Color.Empty, the default, means no override; GetBy(ProcState) applies these only when
		''' they differ from Color.Empty.
		''' </summary>
		Private CustomBackgroundColor_lp As Color
		Private CustomForegroundColor_lp As Color

		Public Sub New()
			Me.New("")
		End Sub

		Public Sub New(name As String)
			Me.New(name, "")
		End Sub

		''' <summary>
		''' Name goes through the property setter, so a separator-like name turns the new state into
		''' a separator.
		''' </summary>
		Public Sub New(name As String, description As String)
			Me.Name = name
			Me.Description = description
		End Sub

        ''' <summary>
        ''' The Name setter alone already marks this name as a separator; the With block sets the
        ''' same kind again. Each call returns a new instance, which is equal only to itself.
        ''' </summary>
        Public Shared Function Separator() As ProcState
            Return New ProcState(SeaparatorName) With {
                            .ProcStateKind = ProcStateKind.VisualSeparator
                        }
        End Function

		''' <summary>
		''' ProcState.Name: Reads: the Name, Writes: Might also change ProcStateKind if Name holds an VisualSeperator Exp.
		''' </summary>
		<PropertyOrderAttribute(10),
		Category("Basic"),
		Description("Process State (N,M,RUN)")> _
		Public Property Name As String
			Get
				Return name_lp
			End Get
			Set(value As String)
				' Leading blanks are ignored, so "  - - - Group" becomes a separator and its text
				' is replaced by SeaparatorName. A Nothing name falls through and is stored as is.
				If value IsNot Nothing AndAlso value.Trim().StartsWith("- - -") Then
					_procStateKindLp = ProcStateKind.VisualSeparator
					name_lp = SeaparatorName
					' A later non-separator name does not reset the kind, so a state once marked
					' as separator stays one.
					Exit Property
				End If
				name_lp = value
			End Set
		End Property

		<PropertyOrderAttribute(20),
		Category("Basic"),
		Description("The Description of the Process State")> _
		Public Property Description As String
			Get
				Return description_lp
			End Get
			Set(value As String)
				description_lp = value
			End Set
		End Property

		<PropertyOrderAttribute(25),
		Category("Basic"),
		Description("Declares the kind of this ProcState")> _
		Public Property ProcStateKind As ProcStateKind
			Get
				' The parentheses group the "*" test with the Normal check, so "*" gives QueryOnly
				' only when the stored kind is Normal, while any name containing "?" gives
				' QueryOnly whatever is stored. Example: "RUN*" stored as Normal reads as
				' QueryOnly; "N" reads as stored.
				If (_procStateKindLp = ProcStateKind.Normal AndAlso Me.Name.Contains("*")) Or Me.Name.Contains("?") Then
					Return ProcStateKind.QueryOnly
				End If
				Return _procStateKindLp
			End Get
			Set(value As ProcStateKind)
				' Sets only the stored kind; the getter can still report QueryOnly for wildcard
				' names.
				_procStateKindLp = value
			End Set
		End Property
		''' <summary>
		''' Hides this ProcState to Views
		''' </summary>
		<PropertyOrderAttribute(30),
		Category("Basic"),
		Description("Defines if this Process State is active")> _
		Public Property Active As Boolean
			Get
				Return isActive_lp
			End Get
			Set
				isActive_lp = Value
			End Set
		End Property

		<Browsable(False), _
		XmlIgnore()
		> _
		Public ReadOnly Property Colors As ProcStateColors.ColorDefinition
			Get
				' Recomputed on every read through ProcStateColors.GetBy, so changes to Name or
				' the custom colours show up at once.
				Return ProcStateColors.GetBy(Me)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the custome background Color of the Process State.
		''' </summary>
		<PropertyOrderAttribute(30),
		Category("Colors"),
		Description("overrides the computed background color based on the Process State Name"), _
		XmlIgnore()
		> _
		Public Property CustomBackgroundColor() As Color
			Get
				Return CustomBackgroundColor_lp
			End Get
			Set(Value As Color)
				CustomBackgroundColor_lp = Value
			End Set
		End Property

		''' <summary>
		''' Carries CustomBackgroundColor as HTML colour text; the Color property is XmlIgnore, so
		''' XmlSerializer persists this public string property instead. It is hidden from the
		''' property grid.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		<Browsable(False)> _
		Public Property CustomBackgroundColorHtml As String
			Get
				Return ColorTranslator.ToHtml(CustomBackgroundColor)
			End Get
			Set(value As String)
				CustomBackgroundColor = ColorTranslator.FromHtml(value)
			End Set
		End Property

		''' <summary>
		''' Computes the background color.
		''' </summary>
		''' <value>let copy from <see cref="CustomBackgroundColor"/> if is set otherwise computes based on Name</value>
		<PropertyOrderAttribute(40),
		Category("Colors"),
		Description("The computed background color based on the Process State Name"), _
		XmlIgnore()
		> _
		ReadOnly Property BackgroundColor() As Color
			Get
				Return Me.Colors.Background
			End Get
		End Property

		<PropertyOrderAttribute(50),
		Category("Colors"),
		Description("overrides the computed foreground color based on the Process State Name"), _
		XmlIgnore()
		> _
		Public Property CustomForegroundColor() As Color
			Get
				Return CustomForegroundColor_lp
			End Get
			Set(Value As Color)
				CustomForegroundColor_lp = Value
			End Set
		End Property

		''' <summary>
		''' Same HTML round trip for the foreground colour.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		<Browsable(False)> _
		Public Property CustomForegroundColorHtml As String
			Get
				Return ColorTranslator.ToHtml(CustomForegroundColor)
			End Get
			Set(value As String)
				CustomForegroundColor = ColorTranslator.FromHtml(value)
			End Set
		End Property

		''' <summary>
		''' Computes the Foreground color.
		''' </summary>
		<PropertyOrderAttribute(60),
		Category("Colors"),
		Description("The computed foreground color based on the Process State Name"), _
		XmlIgnore()
		> _
		ReadOnly Property ForegroundColor() As Color
			Get
				' Custom foreground if set, otherwise derived from the resulting background; for
				' example "N" on LightGray gets Black.
				Return Me.Colors.Foreground
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return Me.DisplayText
		End Function

		<XmlIgnore()
		> _
		Public ReadOnly Property DisplayText() As String
			Get
				' Examples: "N" with "not.Proc." shows "N (not.Proc.)"; "D" without a description
				' shows "D"; a description with an empty name shows only the parenthesized
				' description after a space.
				If Me.ProcStateKind = ProcStateKind.VisualSeparator Then
					Return ProcState.SeaparatorDisplayName
				ElseIf Not String.IsNullOrEmpty(Me.Description) Then
					Return String.Format("{0} ({1})", Me.Name, Me.Description)
				ElseIf Not String.IsNullOrEmpty(Me.Name) Then
					Return Me.Name
				Else
					Return ""
				End If

			End Get
		End Property
		''' <summary>
		''' This Object overload is reached by Object.Equals and the = and &lt;&gt; operators;
		''' anything that is not a ProcState is unequal.
		''' </summary>
		Public Overrides Function Equals(other As Object) As Boolean
			' If parameter is null return false.
			If other Is Nothing Then
				Return False
			End If

			If Not (TypeOf other Is ProcState) Then
				Return False
			End If

			Dim p As ProcState = CType(other, ProcState)

			Return Me.Equals(p)
		End Function 'Equals

		''' <summary>
		''' Me.Equals(other) binds to the typed overload below, so generic collections use the same
		''' rule.
		''' </summary>
		Public Overloads Function EquatableEquals(ByVal other As ProcState) As Boolean Implements IEquatable(Of ProcState).Equals
			Return Me.Equals(other)
		End Function

		''' <summary>
		''' Only the stored name is compared; description, Active and colours are ignored.
		''' </summary>
		Public Overloads Function Equals(ByVal other As ProcState) As Boolean
			' If parameter is null return false:
			If Object.ReferenceEquals(Nothing, other) Then
				Return False
			End If

			' Optimization for a common success case: 
			If Object.ReferenceEquals(Me, other) Then
				' This check runs before the separator rule, so a separator still equals itself,
				' matching its identity hash.
				Return True
			End If

			' Separators are never equal: 
			If Me.ProcStateKind = ProcStateKind.VisualSeparator OrElse other.ProcStateKind = ProcStateKind.VisualSeparator Then
				' Two separators are unequal even with the same name, so IndexOf or Contains never
				' matches one separator with another.
				Return False
			End If

			' Return true if the fields match: 
			Return [String].Equals(name_lp, other.name_lp)
		End Function

		Public Overrides Function GetHashCode() As Integer
			If Me.ProcStateKind = ProcStateKind.VisualSeparator Then
				' Separators hash by identity, in line with their equal-only-to-self rule.
				Return MyBase.GetHashCode
			End If
			Return name_lp.GetHashCode()
		End Function

		Public Shared Operator =(left As ProcState, right As ProcState) As Boolean
			' Object.Equals treats two Nothing operands as equal and one as unequal before calling
			' the overridden Equals.
			Return Object.Equals(left, right)
		End Operator

		Public Shared Operator <>(left As ProcState, right As ProcState) As Boolean
			Return Not Object.Equals(left, right)
		End Operator

	End Class

	''' <summary>
	''' Immutable ProcessState Column Definition
	''' </summary>
	Public Class ProcStateCol
		Implements IEquatable(Of ProcStateCol)
		''' <summary>
		''' ReadOnly fields set only by the constructor keep each instance unchanged after creation.
		''' </summary>
		Public ReadOnly Name As String
		Public ReadOnly Description As String

		Public Sub New()
			Me.New("", "")
		End Sub
		''' <summary>
		''' The description defaults to the name, so ToString then shows the name.
		''' </summary>
		Public Sub New(name As String)
			Me.New(name, name)
		End Sub

		Public Sub New(name As String, description As String)
			Me.Name = name
			Me.Description = description
		End Sub


		Public Overrides Function ToString() As String
			' Shows the Description, not the Name; the parameterless instance shows an empty
			' string.
			Return Me.Description
		End Function

		Public Overrides Function Equals(other As Object) As Boolean
			' If parameter is null return false.
			If other Is Nothing Then
				Return False
			End If

			If Not (TypeOf other Is ProcStateCol) Then
				Return False
			End If

			' The = below follows Option Compare Text, so "Run" equals "RUN"; the description is
			' ignored.
			Dim p As ProcStateCol = CType(other, ProcStateCol)

			' Return true if the fields match:
			Return Me.Name = p.Name
		End Function 'Equals

		''' <summary>
		''' Ignores case like Equals, so equal names give equal hash codes.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return StringComparer.CurrentCultureIgnoreCase.GetHashCode(If(Me.Name, ""))
		End Function

		''' <summary>
		''' Same case-insensitive name rule as Equals(Object), for IEquatable users.
		''' </summary>
		Public Overloads Function Equals1(ByVal other As ProcStateCol) As Boolean Implements IEquatable(Of ProcStateCol).Equals
			If Not other Is Nothing Then
				Return (Me.Name = other.Name)
			End If
			Return False
		End Function

		Public Shared Operator =(left As ProcStateCol, right As ProcStateCol) As Boolean
			Return Object.Equals(left, right)
		End Operator

		Public Shared Operator <>(left As ProcStateCol, right As ProcStateCol) As Boolean
			Return Not Object.Equals(left, right)
		End Operator

		''' <summary>
		''' Comparer for dictionaries and sets keyed by ProcStateCol; equality and hash both ignore
		''' the case of Name.
		''' </summary>
		Friend Class EqualityComparer
			Implements System.Collections.Generic.IEqualityComparer(Of ProcStateCol)


			Public Overloads Function Equals(x As ProcStateCol, y As ProcStateCol) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of ProcStateCol).Equals
				Return x.Name = y.Name
			End Function

			Public Overloads Function GetHashCode(obj As ProcStateCol) As Integer Implements System.Collections.Generic.IEqualityComparer(Of ProcStateCol).GetHashCode
				' Delegates to the instance hash, which ignores case just as the = in Equals does.
				Return obj.GetHashCode()
			End Function

		End Class

	End Class

	Public Class ProcStateColors

		''' <summary>
		''' As a Structure it is copied on return, so GetBy changing Background or Foreground never
		''' alters the shared definitions below.
		''' </summary>
		Public Structure ColorDefinition
			Private background_lp As Color
			Private foreground_lp As Color

			''' <summary>
			''' Foreground stays Color.Empty, so the getter derives it from the background.
			''' </summary>
			Friend Sub New(background As Color)
				Me.New(background, Color.Empty)
			End Sub

			Friend Sub New(background As Color, foreground As Color)
				background_lp = background
				foreground_lp = foreground
			End Sub

			''' <summary>
			''' background color.
			''' </summary>
			Public Property Background As Color
				Get
					Return background_lp
				End Get
				Set(value As Color)
					background_lp = value
				End Set
			End Property

			''' <summary>
			''' computes a foreground color based on <see cref="background_lp">background color</see>.
			''' </summary>
			''' <value>If a foreground color is set at creation the Set value will be ignored</value>
			Public Property Foreground As Color
				Get
					If Me.foreground_lp <> Color.Empty Then
						Return Me.foreground_lp
					End If
					' White text when at least two channels are below 100 or the channel sum is
					' below 400, else black. Blue (0,0,255) has two dark channels, giving White.
					' Orange (255,128,0) has one, but its sum of 383 still gives White. Cyan
					' (0,255,255) sums to 510, giving Black.
					Dim cntDark = 0
					If Me.Background.R < 100 Then cntDark += 1
					If Me.Background.G < 100 Then cntDark += 1
					If Me.Background.B < 100 Then cntDark += 1
					Dim overallColor = 0
					overallColor += Me.Background.R
					overallColor += Me.Background.G
					overallColor += Me.Background.B
					If (cntDark >= 2) Or (overallColor < 400) Then
						Return Color.White
					Else
						Return Color.Black
					End If
				End Get
				Set(value As Color)
					Me.foreground_lp = value
				End Set
			End Property
		End Structure

		Private Shared Unknown_ColorDef As New ColorDefinition(Color.White)
		Public Shared ReadOnly Property Unknown As ColorDefinition
			Get
				Return Unknown_ColorDef
			End Get
		End Property

		Private Shared D_Done_ColorDef As New ColorDefinition(Color.GreenYellow)
		Public Shared ReadOnly Property D_Done As ColorDefinition
			Get
				Return D_Done_ColorDef
			End Get
		End Property

		Private Shared Ok_ColorDef As New ColorDefinition(Color.LightGreen)
		Public Shared ReadOnly Property Ok As ColorDefinition
			Get
				Return Ok_ColorDef
			End Get
		End Property

		Private Shared Wrn_Warning_ColorDef As New ColorDefinition(Color.Cyan)
		Public Shared ReadOnly Property Wrn_Warning As ColorDefinition
			Get
				Return Wrn_Warning_ColorDef
			End Get
		End Property

		Private Shared Err_Error_ColorDef As New ColorDefinition(Color.Red)
		Public Shared ReadOnly Property Err_Error As ColorDefinition
			Get
				Return Err_Error_ColorDef
			End Get
		End Property

		Private Shared P_InProcess_ColorDef As New ColorDefinition(Color.FromArgb(255, 128, 0))
		Public Shared ReadOnly Property P_InProcess As ColorDefinition
			Get
				Return P_InProcess_ColorDef
			End Get
		End Property
		Private Shared M_Manual_ColorDef As New ColorDefinition(Color.Cyan)
		''' <summary>
		''' Darker cyan used when the M name is longer than one character.
		''' </summary>
		Private Shared M_Manual_ColorDef_withWildcard As New ColorDefinition(Color.FromArgb(0, 232, 232))
		Public Shared ReadOnly Property M_Manual(Optional withWildcard As Boolean = False) As ColorDefinition
			Get
				If withWildcard Then
					Return M_Manual_ColorDef_withWildcard
				End If
				Return M_Manual_ColorDef
			End Get
		End Property

		Private Shared X_Excluded_ColorDef As New ColorDefinition(Color.Red)
		Public Shared ReadOnly Property X_Excluded As ColorDefinition
			Get
				Return X_Excluded_ColorDef
			End Get
		End Property

		Private Shared N_None_ColorDef As New ColorDefinition(Color.LightGray)
		Public Shared ReadOnly Property N_None As ColorDefinition
			Get
				Return N_None_ColorDef
			End Get
		End Property

		Private Shared A_Automatic_ColorDef As New ColorDefinition(Color.Blue)
		Public Shared ReadOnly Property A_Automatic As ColorDefinition
			Get
				Return A_Automatic_ColorDef
			End Get
		End Property


		''' <summary>
		''' Starts from the name-based definition. Separators then get Transparent on DarkGray and
		''' skip custom colours; otherwise each non-empty custom colour replaces its part. Example:
		''' "X.PLM.ERR" starts as Red, the custom (192,0,0) replaces the background, and the derived
		''' text is White because two channels are below 100.
		''' </summary>
		Public Overloads Shared Function GetBy(procState As ProcState) As ColorDefinition
			Dim result = ProcStateColors.GetBy(procState.Name)
			If (procState.ProcStateKind = ProcStateKind.VisualSeparator) Then
				result.Background = Color.Transparent
				result.Foreground = Color.DarkGray
				Return result
			End If
			If procState.CustomBackgroundColor <> Color.Empty Then
				result.Background = procState.CustomBackgroundColor
			End If
			If procState.CustomForegroundColor <> Color.Empty Then
				result.Foreground = procState.CustomForegroundColor
			End If
			Return result
		End Function

		''' <summary>
		''' Prefix rules run before suffix rules, so "X.PLM.ERR" is Excluded, not Error. StartsWith
		''' and EndsWith are case-sensitive, but = "D" follows Option Compare Text and matches "d"
		''' too. "D*OK" has no dot before OK, so it falls to Unknown.
		''' </summary>
		Private Overloads Shared Function GetBy(procStateName As String) As ColorDefinition
			If procStateName.StartsWith("A") Then
				Return ProcStateColors.A_Automatic
			ElseIf procStateName.StartsWith("N") Then
				Return ProcStateColors.N_None
			ElseIf procStateName.StartsWith("X") Then
				Return ProcStateColors.X_Excluded
			ElseIf procStateName.StartsWith("M") Then
				Return ProcStateColors.M_Manual(procStateName.Length > 1)
			ElseIf procStateName.StartsWith("P") Then
				Return ProcStateColors.P_InProcess
			ElseIf procStateName.EndsWith(".ERR") Then
				Return ProcStateColors.Err_Error
			ElseIf procStateName.EndsWith(".W") Or procStateName.EndsWith(".WRN") Then
				Return ProcStateColors.Wrn_Warning
			ElseIf procStateName.EndsWith(".OK") Then
				Return ProcStateColors.Ok
			ElseIf procStateName = "D" Then
				Return ProcStateColors.D_Done
			Else
				Return ProcStateColors.Unknown
			End If
		End Function

	End Class


	<Serializable()> _
	Public Class ProcStates
		Inherits List(Of ProcState)
		Implements IProcStates

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Goes through AddProcStates, so inactive states are dropped, same-named states replace
		''' earlier ones and consecutive separators collapse.
		''' </summary>
		Public Sub New(initialProcStates As IEnumerable(Of ProcState))
			MyBase.New
			Me.AddProcStates(initialProcStates)
		End Sub

		''' <summary>
		''' Built on first use; every caller then gets the same shared list of N, M and X.
		''' </summary>
		Public ReadOnly Property Basic As IProcStates Implements IProcStates.Basic
			Get
				Return CommonEditProcStatesGet()
			End Get
		End Property

		Public ReadOnly Property Common As IProcStates Implements IProcStates.Common
			Get
				Return CommonFilterProcStatesGet()
			End Get
		End Property

		''' <summary>
		''' Builds a new list on each read. Common already ends with a separator, so the added
		''' Separator() is skipped. A state here whose name matches a common one, ignoring case,
		''' replaces it at the common position.
		''' </summary>
		Public ReadOnly Property IncludingCommon As IProcStates Implements IProcStates.IncludingCommon
			Get
				Dim result = New ProcStates()
				result.AddProcStates(Me.Common)
				result.AddProcState(ProcState.Separator())
				result.AddProcStates(Me)
				Return result
			End Get
		End Property

		Private Shared Function CommonEditProcStatesGet() As IProcStates
			' The Static local keeps the list across calls; it is Nothing until the first call
			' fills it.
			Static commonEditProcStates_p As ProcStates = Nothing
			If (commonEditProcStates_p Is Nothing) Then
				commonEditProcStates_p = New ProcStates()
				commonEditProcStates_p.AddProcState(New ProcState("N", "not.Proc."))
				commonEditProcStates_p.AddProcState(New ProcState("M", "Manual"))
				commonEditProcStates_p.AddProcState(New ProcState("X", "eXcluded"))
			End If
			Return commonEditProcStates_p
		End Function

		Private Shared Function CommonFilterProcStatesGet() As IProcStates
			Static commonViewProcStates_p As ProcStates = Nothing
			If (commonViewProcStates_p Is Nothing) Then
				commonViewProcStates_p = New ProcStates()
				commonViewProcStates_p.AddProcState(New ProcState("N", "not.Proc."))
				commonViewProcStates_p.AddProcState(New ProcState("M", "Manual"))
				commonViewProcStates_p.AddProcState(New ProcState("X", "eXcluded"))
				commonViewProcStates_p.AddProcState(New ProcState("X.PLM.ERR", "has PLM Issue") With {.CustomBackgroundColor = Color.FromArgb(192, 0, 0)})
				commonViewProcStates_p.AddProcState(ProcState.Separator)
				' "RUN*" and "D*" match no name rule and would get Unknown's White; "P*" and "X*"
				' take the P and X colours. All names containing * read as QueryOnly.
				commonViewProcStates_p.AddProcState(New ProcState("RUN*", "to.RUN All") With {.CustomBackgroundColor = Color.Yellow})
				commonViewProcStates_p.AddProcState(New ProcState("P*", "in.Proc All"))
				commonViewProcStates_p.AddProcState(New ProcState("X*", "eXclude All"))
				commonViewProcStates_p.AddProcState(ProcState.Separator)
				commonViewProcStates_p.AddProcState(New ProcState("D*", "Done All"))
				commonViewProcStates_p.AddProcState(New ProcState("D*OK", "Done All with OK") With {.CustomBackgroundColor = Color.Green})
				commonViewProcStates_p.AddProcState(New ProcState("D*WRN", "Done All with WRN") With {.CustomBackgroundColor = Color.FromArgb(0, 232, 232)})
				commonViewProcStates_p.AddProcState(New ProcState("D*ERR", "Done All with ERROR") With {.CustomBackgroundColor = Color.Red})
				commonViewProcStates_p.AddProcState(ProcState.Separator)
			End If
			Return commonViewProcStates_p
		End Function

		''' <summary>
		''' Linear search returning the first match; = ignores case here, so "run" finds "RUN". On a
		''' miss, procState is left unchanged.
		''' </summary>
		Public Function TryGet(byProcStateName As String, ByRef procState As ProcState) As Boolean Implements IProcStates.TryGet
			For Each ps As ProcState In Me
				If (ps.Name = byProcStateName) Then
					procState = ps
					Return True
				End If
			Next
			Return False
		End Function

		Private Overloads Sub AddProcState(procState As ProcState)
			' A separator is appended only when the list is empty or its last item is not a
			' separator, so a run of separators shrinks to one.
			If procState.ProcStateKind = ProcStateKind.VisualSeparator Then
				' ad Separator if not allready alast item
				If Me.Count = 0 OrElse Me.Item(Me.Count - 1).ProcStateKind <> ProcStateKind.VisualSeparator Then
					Me.Add(procState)
				End If
				Exit Sub
			End If
			' Matches by name ignoring case. A hit is overwritten in place, so order follows the
			' first occurrence and content follows the last.
			Dim pos = Me.FindIndex(Function(x_p) x_p.Name = procState.Name)
			If pos < 0 Then
				Me.Add(procState)
			Else
				Me.Item(pos) = procState
			End If
		End Sub

		Private Overloads Sub AddProcStates(procStates As IEnumerable(Of ProcState))
			For Each ps In procStates
				If ps.Active Then
					Me.AddProcState(ps)
				End If
			Next
		End Sub


	End Class

End Namespace
