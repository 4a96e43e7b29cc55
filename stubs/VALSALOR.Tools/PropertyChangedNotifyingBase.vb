' Stand-in for the maker's library VALSALOR.Tools (PropertyChangedNotifyingBase): written from 002's callers.

Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace VALSALOR.Tools

    ''' <summary>
    ''' Base for classes whose properties keep their values in a store keyed by the property name.
    ''' SetValue raises PropertyChanged when a value changes. The store is private, so XmlSerializer
    ''' sees only the derived class's public properties.
    ''' </summary>
    Public Class PropertyChangedNotifyingBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private ReadOnly Values As New Dictionary(Of String, Object)

        ''' <summary>
        ''' The stored value; when none was set, the property's DefaultValueAttribute converted to
        ''' T, else Nothing. (XmlSerializer leaves out values equal to DefaultValue, so they read
        ''' back as "not set" and must still give that default.)
        ''' </summary>
        Protected Function GetValue(Of T)(key As String) As T
            Dim stored As Object = Nothing
            If Values.TryGetValue(key, stored) Then
                If stored Is Nothing Then Return Nothing
                Return DirectCast(stored, T)
            End If
            Return DefaultValueGet(Of T)(key)
        End Function

        Protected Function GetValue(<CallerMemberName> Optional key As String = Nothing) As String
            Return GetValue(Of String)(key)
        End Function

        Protected Sub SetValue(Of T)(value As T, <CallerMemberName> Optional key As String = Nothing)
            Dim old As Object = Nothing
            Dim had = Values.TryGetValue(key, old)
            Values(key) = value
            If Not had OrElse Not Object.Equals(old, value) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(key))
            End If
        End Sub

        ''' <summary>
        ''' One "label:value" line per property marked with a ToStringSettingsAttribute (matched by
        ''' name; it carries ShortName, ShowIfEmpty, ShowIfDefault and Exclude): excluded ones are
        ''' left out, and so are empty values and values equal to the property's default unless the
        ''' attribute asks to show them. The label is ShortName, or the property name when that is "".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim lines As New List(Of String)
            For Each prop In Me.GetType().GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If Not prop.CanRead OrElse prop.GetIndexParameters().Length > 0 Then Continue For
                Dim attr = prop.GetCustomAttributes(True).FirstOrDefault(Function(a) a.GetType().Name = "ToStringSettingsAttribute")
                If attr Is Nothing OrElse CBool(AttrMember(attr, "Exclude")) Then Continue For
                Dim value = prop.GetValue(Me)
                Dim text = If(value Is Nothing, "", value.ToString())
                If text = "" AndAlso Not CBool(AttrMember(attr, "ShowIfEmpty")) Then Continue For
                If Object.Equals(value, DefaultValueOf(prop)) AndAlso Not CBool(AttrMember(attr, "ShowIfDefault")) Then Continue For
                Dim label = CStr(AttrMember(attr, "ShortName"))
                lines.Add(If(String.IsNullOrEmpty(label), prop.Name, label) & ":" & text)
            Next
            Return String.Join(vbCrLf, lines)
        End Function

        Private Shared Function AttrMember(attr As Object, name As String) As Object
            Return attr.GetType().GetProperty(name)?.GetValue(attr)
        End Function

        ''' <summary>
        ''' The DefaultValueAttribute's value as the property's type, else the type's own default.
        ''' </summary>
        Private Shared Function DefaultValueOf(prop As Reflection.PropertyInfo) As Object
            Dim target = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
            Dim attr = TryCast(prop.GetCustomAttributes(GetType(DefaultValueAttribute), True).FirstOrDefault(), DefaultValueAttribute)
            If attr Is Nothing Then
                If Nullable.GetUnderlyingType(prop.PropertyType) Is Nothing AndAlso target.IsValueType Then Return Activator.CreateInstance(target)
                Return Nothing
            End If
            If attr.Value Is Nothing OrElse target.IsInstanceOfType(attr.Value) Then Return attr.Value
            Try
                If target.IsEnum Then Return [Enum].ToObject(target, attr.Value)
                Return Convert.ChangeType(attr.Value, target, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return attr.Value
            End Try
        End Function

        Private Function DefaultValueGet(Of T)(key As String) As T
            Dim prop = TypeDescriptor.GetProperties(Me.GetType())(key)
            Dim attr = TryCast(prop?.Attributes(GetType(DefaultValueAttribute)), DefaultValueAttribute)
            If attr Is Nothing OrElse attr.Value Is Nothing Then Return Nothing
            If TypeOf attr.Value Is T Then Return DirectCast(attr.Value, T)
            Try
                Dim target = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))
                If target.IsEnum Then Return DirectCast([Enum].ToObject(target, attr.Value), T)
                Return DirectCast(Convert.ChangeType(attr.Value, target, Globalization.CultureInfo.InvariantCulture), T)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
