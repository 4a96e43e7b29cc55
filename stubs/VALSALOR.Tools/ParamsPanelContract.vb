' Stand-in for the maker's library VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract: written from 002's callers.

Imports System.ComponentModel

Namespace VALSALOR.PlmJobManager.OnDemand.ParamsPanel.Contract

    ''' <summary>
    ''' Settings of the parameter panel of a process group.
    ''' </summary>
    <Serializable()>
    Public Class ParameterPanelConfig
    End Class

    ''' <summary>
    ''' Shows a ParameterPanelConfig expandable in a property grid, with its properties as one line
    ''' "Name:[value] - " per property.
    ''' </summary>
    Public Class ParameterPanelConfigConverter
        Inherits ExpandableObjectConverter

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is ParameterPanelConfig Then
                Dim sb As New System.Text.StringBuilder
                For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(value)
                    If pd.IsBrowsable Then sb.Append(pd.Name & ":[" & Convert.ToString(pd.GetValue(value)) & "] - ")
                Next
                Return sb.ToString
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

End Namespace
