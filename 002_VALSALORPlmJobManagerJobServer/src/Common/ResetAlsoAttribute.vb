Namespace Common

    ''' <summary>
    ''' Names a further property that is reset to its default value together with the property
    ''' that carries this attribute, e.g. Sites_MultiSiteSelection with Sites_OwningSite.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
    Public Class ResetAlsoAttribute
        Inherits Attribute

        Public Sub New(PropertyName_p As String)
            PropertyName = PropertyName_p
        End Sub

        ''' <summary>
        ''' Name of the property to reset as well.
        ''' </summary>
        Public ReadOnly Property PropertyName As String

    End Class

End Namespace
