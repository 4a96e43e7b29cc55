' Converter used in a property grid to show a StatusConfig as a one-line summary. It builds on
' PropertySorter and hands every other type or destination to the base class.
Imports System.ComponentModel

Namespace ProcessGroupConfig

    Public Class StatusConfigConverter
        Inherits VALSALOR.Tools.OrderedPropertyGrid.PropertySorter

        ''' <summary>
        ''' Reports that StatusConfig itself is a supported destination; every other destination is
        ''' decided by the base class.
        ''' </summary>
        Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
            ByVal destinationType As System.Type) As Boolean

            If (destinationType Is GetType(StatusConfig)) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
            ByVal culture As System.Globalization.CultureInfo, _
            ByVal value As Object, _
            ByVal destinationType As System.Type) As Object

            ' Only a StatusConfig going to a string gets the summary, and each of the three parts
            ' ends with " - ". For example: "Set P.Stat=[A] - If P.Stat=[B] - NOT if P.Stat=[C] -
            ' ".
            If ((destinationType Is GetType(System.String)) AndAlso _
                 (TypeOf value Is StatusConfig)) Then
                Dim sc As StatusConfig = CType(value, StatusConfig)
                Dim sb As New System.Text.StringBuilder
                sb.Append("Set P.Stat=[" & sc.JobPlanerObjectStatusSetTo & "] - ")
                sb.Append("If P.Stat=[" & sc.JobPlanerObjectStateChangeAllowIfStatusIsLike & "] - ")
                sb.Append("NOT if P.Stat=[" & sc.JobPlanerObjectStateChangeAllowIfStatusIsNOTLike & "] - ")
                Return sb.ToString()
            End If
            Return MyBase.ConvertTo(context, _
                culture, value, destinationType)
        End Function
    End Class

End Namespace
