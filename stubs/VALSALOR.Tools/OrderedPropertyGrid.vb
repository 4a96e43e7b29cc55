' Stand-in for the maker's library VALSALOR.Tools (OrderedPropertyGrid): written from 002's callers.

Imports System.ComponentModel
Imports System.Linq

Namespace VALSALOR.Tools.OrderedPropertyGrid

    ''' <summary>
    ''' Position of a property in the grid (lower comes first).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public Class PropertyOrderAttribute
        Inherits Attribute

        Public ReadOnly Property Order As Integer

        Public Sub New(order As Integer)
            _Order = order
        End Sub

    End Class

    ''' <summary>
    ''' Expandable converter that lists the properties by PropertyOrder, then by name; properties
    ''' without PropertyOrder come last.
    ''' </summary>
    Public Class PropertySorter
        Inherits ExpandableObjectConverter

        Public Overrides Function GetPropertiesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes() As Attribute) As PropertyDescriptorCollection
            If value Is Nothing Then Return PropertyDescriptorCollection.Empty
            Dim pdc = TypeDescriptor.GetProperties(value, attributes)
            Dim orderedNames = pdc.Cast(Of PropertyDescriptor)() _
                .OrderBy(Function(pd)
                             Dim attr = TryCast(pd.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)
                             Return If(attr Is Nothing, Integer.MaxValue, attr.Order)
                         End Function) _
                .ThenBy(Function(pd) pd.Name, StringComparer.Ordinal) _
                .Select(Function(pd) pd.Name) _
                .ToArray()
            Return pdc.Sort(orderedNames)
        End Function

    End Class

End Namespace
