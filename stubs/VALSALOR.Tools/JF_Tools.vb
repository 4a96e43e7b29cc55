' Stand-in for the maker's library VALSALOR.Tools (JF_Tools): written from 002's callers.

Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace VALSALOR.Tools

    Public Module JF_Tools

        Public Enum ResState_Enum
            Err
            Success
            NothingDone
        End Enum

        ''' <summary>
        ''' Converts value to T with VB conversion rules; Nothing, DBNull or a failed conversion
        ''' give defaultValue.
        ''' </summary>
        Public Function CTypeTryDefault(Of T)(value As Object, defaultValue As T) As T
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return defaultValue
            If TypeOf value Is T Then Return DirectCast(value, T)
            Try
                Return DirectCast(CTypeDynamic(value, GetType(T)), T)
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function

        Public Function IIfG(Of T)(condition As Boolean, truePart As T, falsePart As T) As T
            If condition Then Return truePart
            Return falsePart
        End Function

        Public Function BoolToTxt(b As Boolean) As String
            Return If(b, "Yes", "No")
        End Function

        ''' <summary>
        ''' Value equality: Nothing equals only Nothing, arrays are compared element by element,
        ''' everything else through Equals.
        ''' </summary>
        Public Function ObjectsAreEqual(a As Object, b As Object) As Boolean
            If a Is Nothing AndAlso b Is Nothing Then Return True
            If a Is Nothing OrElse b Is Nothing Then Return False
            If Object.ReferenceEquals(a, b) Then Return True
            If TypeOf a Is Array AndAlso TypeOf b Is Array Then
                Dim arrA = DirectCast(a, Array)
                Dim arrB = DirectCast(b, Array)
                If arrA.Length <> arrB.Length Then Return False
                Dim enumB = arrB.GetEnumerator()
                For Each itemA In arrA
                    enumB.MoveNext()
                    If Not ObjectsAreEqual(itemA, enumB.Current) Then Return False
                Next
                Return True
            End If
            Return a.Equals(b)
        End Function

        ''' <summary>
        ''' Deep copy of the same type: binary round trip for [Serializable] types, otherwise (or if
        ''' that fails) an XmlSerializer round trip of obj.GetType().
        ''' </summary>
        Public Function CloneObject(obj As Object) As Object
            If obj Is Nothing Then Return Nothing
            Dim objType As Type = obj.GetType()
            If objType.IsSerializable Then
                Try
                    Using ms As New MemoryStream()
                        Dim bf As New BinaryFormatter()
                        bf.Serialize(ms, obj)
                        ms.Position = 0
                        Return bf.Deserialize(ms)
                    End Using
                Catch ex As Exception
                    ' falls through to the XML round trip
                End Try
            End If
            Dim ser As New XmlSerializer(objType)
            Using sw As New StringWriter()
                ser.Serialize(sw, obj)
                Using sr As New StringReader(sw.ToString())
                    Return ser.Deserialize(sr)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' XmlSerializer text of obj (type T; the runtime type when T is Object).
        ''' </summary>
        Public Function ObjectToXml(Of T)(obj As T) As String
            Dim objType As Type = GetType(T)
            If obj IsNot Nothing AndAlso objType Is GetType(Object) Then objType = obj.GetType()
            Dim ser As New XmlSerializer(objType)
            Using sw As New Utf8StringWriter()
                Using xw = XmlWriter.Create(sw, New XmlWriterSettings With {.Indent = True})
                    ser.Serialize(xw, obj)
                End Using
                Return sw.ToString()
            End Using
        End Function

        ''' <summary>
        ''' Reads XmlSerializer text back into a T. Nothing or "" gives Nothing; malformed XML throws.
        ''' </summary>
        Public Function ObjectFromXml(Of T)(xml As String) As T
            If String.IsNullOrEmpty(xml) Then Return Nothing
            Dim ser As New XmlSerializer(GetType(T))
            Using sr As New StringReader(xml)
                Return DirectCast(ser.Deserialize(sr), T)
            End Using
        End Function

        ''' <summary>
        ''' Declares utf-8 in the XML header, as the text is usually written to UTF-8 files.
        ''' </summary>
        Private Class Utf8StringWriter
            Inherits StringWriter
            Public Overrides ReadOnly Property Encoding As Encoding
                Get
                    Return New UTF8Encoding(False)
                End Get
            End Property
        End Class

    End Module

End Namespace
