Imports System.ComponentModel
Imports System.Drawing.Design
Imports JFCollectionEditor


''' <summary>
''' Editor to reset all errors and processed objects count of the Jobcontrol
''' </summary>
''' <remarks></remarks>
Public Class JobControlErrorCountResetEditor
	Inherits UITypeEditor


	''' <summary>
	''' Cancel returns the incoming object unchanged. OK returns a fresh counter, so the
	''' original instance is never modified here.
	''' </summary>
	Public Overrides Function EditValue(context As ITypeDescriptorContext,
															provider As IServiceProvider,
															value As Object) As Object

		Dim returnCount As JobControlErrorCount_cls

		returnCount = CType(value, JobControlErrorCount_cls)

		Dim msgResult As MsgBoxResult = MsgBox("Reset Error Count and Processed Objects of this JobControl Rule?", MsgBoxStyle.OkCancel, "Reset Error Count?")

		If msgResult = MsgBoxResult.Ok Then
			' Reset to default Value 
			returnCount = New JobControlErrorCount_cls

			' The constructor already sets both counters to 0, and this call repeats that.
			returnCount.ResetToDefault()

		End If

		Return returnCount

	End Function

	Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
		Return UITypeEditorEditStyle.Modal
	End Function

End Class

''' <summary>
''' Counter for errors of a Jobcontrol
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class JobControlErrorCount_cls

	Public Sub New()
		MyBase.New()
		ResetToDefault()
	End Sub

	Public Sub ResetToDefault()
		ErrorCountN = 0
		ProcessedObjectsN = 0
	End Sub

	''' <summary>
	''' Key to write into database as JobControlToken 
	''' Each message holds its ClientToken as its name 
	''' </summary>
	Public Const JobRuleErrorCountKey As String = "JobControlRule.JobControlErrorCount"

	Public Property ErrorCountN() As Integer

	Public Property ProcessedObjectsN() As Integer

	Public ReadOnly Property ErrorRate As Double
		Get
			Dim tmpErrorRate As Double = 0.0

			' With no processed objects the rate stays 0.0 instead of dividing by zero.
			' Example: 3 errors of 40 objects give 7.5, and 1 of 3 gives 33.33.
			If ProcessedObjectsN <> 0 Then
				' convert Integer to double for correct calculation
				tmpErrorRate = Math.Round(CDbl(ErrorCountN) / CDbl(ProcessedObjectsN) * 100, 2)
			End If

			Return tmpErrorRate

		End Get
	End Property

	Public Overrides Function ToString() As String
		' ErrorRate is formatted with the current culture. Example: "Processed N: 40 // Error
		' N: 3 // Error Rate: 7.5%".
		Return $"Processed N: {ProcessedObjectsN} // Error N: {ErrorCountN} // Error Rate: {ErrorRate}%"
	End Function

End Class
