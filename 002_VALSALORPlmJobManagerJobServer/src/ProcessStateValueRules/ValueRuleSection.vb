' Parses one rule-section string into a section type, an operator and a value, and renders it back
' in brackets; new instances come only from Parse or Empty.
Imports System.Text.RegularExpressions

Namespace ProcessStateValueRules

	Public Class ValueRuleSection

		Private type_lp As SectionTypes.SectionType = Nothing
		Private operatorType_lp As OperatorTypes.OperatorType = Nothing
		Private value_lp As String = String.Empty

		Private Sub New()
			' to avoid direct access
		End Sub

		Public Property Type As SectionTypes.SectionType
			Get
				Return type_lp
			End Get
			Friend Set(value As SectionTypes.SectionType)
				type_lp = value
			End Set
		End Property

		Public Property OperatorType As OperatorTypes.OperatorType
			Get
				Return operatorType_lp
			End Get
			Friend Set(value As OperatorTypes.OperatorType)
				operatorType_lp = value
			End Set
		End Property

		Public Property Value As String
			Get
				Return value_lp
			End Get
			Friend Set(value As String)
				value_lp = value
			End Set
		End Property

		Friend ReadOnly Property IsValid() As Boolean
			Get
                ' A section that failed to parse keeps a Nothing type or operator or an empty
                ' value, and so is invalid.
                Return (Me.Type IsNot Nothing) AndAlso (Me.OperatorType IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(Me.Value))
			End Get
		End Property

		''' <summary>
		''' Splits on the operator's ToString text as a regular-expression pattern: part 0 names the
		''' section type and part 1 is the value; later parts are dropped. Without an operator or a
		''' second part, Type stays Nothing and Value stays empty.
		''' </summary>
		Friend Shared Function Parse(sectionString As String) As ValueRuleSection
            Dim result = New ValueRuleSection With {
                .OperatorType = OperatorTypes.OperatorType.ByRuleSection(sectionString)
            }
            If result.OperatorType IsNot Nothing Then
				Dim sectionParts = Regex.Split(sectionString, result.OperatorType.ToString)
				If sectionParts.Length >= 2 Then
                    result.Type = SectionTypes.SectionType.BySectionName(sectionParts(0))
					result.Value = sectionParts(1)
				End If
			End If
			Return result
		End Function

		Friend Shared ReadOnly Property Empty As ValueRuleSection
			Get
				' Returns a fresh, invalid instance on every read.
				Return New ValueRuleSection
			End Get
		End Property

		Public Overrides Function ToString() As String
            Return $"[{Me.Type}{Me.OperatorType}{Me.Value}]"
		End Function


    End Class

End Namespace
