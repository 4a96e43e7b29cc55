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
