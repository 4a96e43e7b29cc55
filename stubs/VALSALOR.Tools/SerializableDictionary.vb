' Stand-in for the maker's library VALSALOR.Tools (SerializableDictionary): written from 002's callers.

Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace VALSALOR.Tools

    ''' <summary>
    ''' A Dictionary that XmlSerializer can write and read: each entry becomes
    ''' &lt;item&gt;&lt;key&gt;…&lt;/key&gt;&lt;value&gt;…&lt;/value&gt;&lt;/item&gt;.
    ''' </summary>
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            Dim wasEmpty = reader.IsEmptyElement
            reader.Read()
            If wasEmpty Then Exit Sub
            reader.MoveToContent()
            While reader.NodeType <> XmlNodeType.EndElement AndAlso reader.NodeType <> XmlNodeType.None
                If reader.NodeType = XmlNodeType.Element AndAlso reader.LocalName = "item" Then
                    reader.ReadStartElement("item")
                    reader.MoveToContent()
                    reader.ReadStartElement("key")
                    Dim key = DirectCast(keySerializer.Deserialize(reader), TKey)
                    reader.ReadEndElement()
                    reader.MoveToContent()
                    Dim value As TValue = Nothing
                    If reader.IsEmptyElement Then
                        reader.Read()
                    Else
                        reader.ReadStartElement("value")
                        value = DirectCast(valueSerializer.Deserialize(reader), TValue)
                        reader.ReadEndElement()
                    End If
                    reader.MoveToContent()
                    reader.ReadEndElement()
                    Me.Add(key, value)
                Else
                    reader.Skip()
                End If
                reader.MoveToContent()
            End While
            reader.ReadEndElement()
        End Sub

        Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            For Each pair In Me
                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, pair.Key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                If pair.Value IsNot Nothing Then valueSerializer.Serialize(writer, pair.Value)
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next
        End Sub

    End Class

End Namespace
