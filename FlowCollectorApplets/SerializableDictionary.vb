Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace Global.QuataRo.Shared.Components.General

    ''' <summary>A dictionary the XmlSerializer can write: one item element per entry.</summary>
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            Dim isEmpty As Boolean = reader.IsEmptyElement
            reader.Read()
            If isEmpty Then Return
            While reader.NodeType <> XmlNodeType.EndElement
                reader.ReadStartElement("item")
                reader.ReadStartElement("key")
                Dim key = CType(keySerializer.Deserialize(reader), TKey)
                reader.ReadEndElement()
                reader.ReadStartElement("value")
                Dim value = CType(valueSerializer.Deserialize(reader), TValue)
                reader.ReadEndElement()
                Add(key, value)
                reader.ReadEndElement()
                reader.MoveToContent()
            End While
            reader.ReadEndElement()
        End Sub

        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            For Each pair In Me
                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, pair.Key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                valueSerializer.Serialize(writer, pair.Value)
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next
        End Sub

    End Class

End Namespace
