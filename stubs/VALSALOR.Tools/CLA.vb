' Stand-in for the maker's library VALSALOR.Tools (CLA, command-line arguments): written from 002's callers.

Imports System.Reflection

Namespace VALSALOR.Tools.CLA

    ''' <summary>
    ''' Base class of the command-line action classes (found by reflection in other assemblies).
    ''' </summary>
    Public Class CLA_Base_cls
    End Class

    Public Class Tools

        ''' <summary>
        ''' Marks a property of an action class as a command-line parameter.
        ''' </summary>
        <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
        Public Class ParamAttribute
            Inherits Attribute

            Public Property DisplayName As String
            Public Property UsageDescription As String
            Public Property DefaultValue As Object
        End Class

        ''' <summary>
        ''' A parameter attribute together with the property it sits on.
        ''' </summary>
        Public Class ParamProperty_Info
            Public ReadOnly Property ParamAttribute As ParamAttribute
            Public ReadOnly Property PropertyInfo As PropertyInfo

            Public Sub New(attribute As ParamAttribute, pi As PropertyInfo)
                _ParamAttribute = attribute
                _PropertyInfo = pi
            End Sub
        End Class

        ''' <summary>
        ''' Description text of a parameter: the usage description, then a line with the
        ''' parameter's name and type, and one with its default value when there is one.
        ''' </summary>
        Public Shared Function PropertyInfoFormatedStringGet(info As ParamProperty_Info) As String
            If info Is Nothing Then Return ""
            Dim sb As New System.Text.StringBuilder()
            If info.ParamAttribute IsNot Nothing AndAlso Not String.IsNullOrEmpty(info.ParamAttribute.UsageDescription) Then
                sb.Append(info.ParamAttribute.UsageDescription)
            End If
            If info.PropertyInfo IsNot Nothing Then
                If sb.Length > 0 Then sb.AppendLine()
                sb.Append($"Parameter: -{info.PropertyInfo.Name} ({info.PropertyInfo.PropertyType.Name})")
            End If
            Dim defaultValue = info.ParamAttribute?.DefaultValue
            If defaultValue IsNot Nothing AndAlso defaultValue.ToString() <> "" Then
                If sb.Length > 0 Then sb.AppendLine()
                sb.Append($"Default: {defaultValue}")
            End If
            Return sb.ToString()
        End Function

    End Class

End Namespace
