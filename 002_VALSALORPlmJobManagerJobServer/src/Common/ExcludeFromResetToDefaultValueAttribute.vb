Namespace Common

    ''' <summary>
    ''' Marks a property that keeps its value when a settings object is reset to its DefaultValue
    ''' attributes.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public Class ExcludeFromResetToDefaultValueAttribute
        Inherits Attribute

        Public Sub New()
        End Sub

    End Class

End Namespace
