' Stand-in for the maker's library VALSALOR.Tools (JF_ObjectSerialization_cls): written from 002's callers.

Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace VALSALOR.Tools

    ''' <summary>
    ''' Writes objects to XML files and reads them back with XmlSerializer. Failures do not throw:
    ''' they are kept in ReturnValues, and a read that fails gives Nothing.
    ''' </summary>
    Public Class JF_ObjectSerialization_cls

        ''' <summary>
        ''' Result of the last write or read.
        ''' </summary>
        Public Property ReturnValues As New JF_Return_cls

        ''' <summary>
        ''' Writes obj as UTF-8 XML to the file.
        ''' </summary>
        Public Function WriteToXML_DPNE(obj As Object, file_DPNE As String, extraTypes As Type()) As JF_Return_cls
            Return WriteToXML_DPNE(obj, file_DPNE, New UTF8Encoding(False), extraTypes)
        End Function

        Public Function WriteToXML_DPNE(obj As Object, file_DPNE As String, encoding As Encoding, extraTypes As Type()) As JF_Return_cls
            ReturnValues = New JF_Return_cls
            Try
                If obj Is Nothing Then Throw New ArgumentNullException(NameOf(obj))
                If encoding Is Nothing Then encoding = New UTF8Encoding(False)
                Dim ser = SerializerGet(obj.GetType(), extraTypes)
                Using ms As New MemoryStream()
                    Using xw = XmlWriter.Create(ms, New XmlWriterSettings With {.Indent = True, .Encoding = encoding})
                        ser.Serialize(xw, obj)
                    End Using
                    File.WriteAllBytes(file_DPNE, ms.ToArray())
                End Using
                ReturnValues.ResultBol = True
            Catch ex As Exception
                ReturnValues.Ex = ex
                ReturnValues.ErrMsg = $"write xml file failed:{file_DPNE}"
            End Try
            Return ReturnValues
        End Function

        ''' <summary>
        ''' Reads the file as a T; the encoding comes from the XML declaration. A missing or
        ''' unreadable file gives Nothing.
        ''' </summary>
        Public Function ReadFromXML_DPNE(Of T)(file_DPNE As String, extraTypes As Type()) As T
            Return ReadFromXML_DPNE(Of T)(file_DPNE, Nothing, extraTypes)
        End Function

        ''' <summary>
        ''' Reads the file as a T, decoding its text with the given encoding (Nothing: as the XML
        ''' declaration says).
        ''' </summary>
        Public Function ReadFromXML_DPNE(Of T)(file_DPNE As String, encoding As Encoding, extraTypes As Type()) As T
            ReturnValues = New JF_Return_cls
            If Not File.Exists(file_DPNE) Then
                ReturnValues.ErrMsg = $"file not found:{file_DPNE}"
                Return Nothing
            End If
            Try
                Dim settings As New XmlReaderSettings With {.CloseInput = True}
                Using xr = If(encoding Is Nothing, XmlReader.Create(file_DPNE, settings),
                              XmlReader.Create(New StreamReader(file_DPNE, encoding, True), settings))
                    Dim result = DirectCast(SerializerGet(GetType(T), extraTypes).Deserialize(xr), T)
                    ReturnValues.ResultBol = True
                    Return result
                End Using
            Catch ex As Exception
                ReturnValues.Ex = ex
                ReturnValues.ErrMsg = $"read xml file failed:{file_DPNE}"
                Return Nothing
            End Try
        End Function

        Private Shared Function SerializerGet(t As Type, extraTypes As Type()) As XmlSerializer
            If extraTypes Is Nothing OrElse extraTypes.Length = 0 Then Return New XmlSerializer(t)
            Return New XmlSerializer(t, extraTypes)
        End Function

    End Class

End Namespace
