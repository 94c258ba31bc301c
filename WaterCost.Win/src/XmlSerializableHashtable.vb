Imports System.Xml
Imports System.Xml.Serialization
Namespace WaterCost.Win
    ''' <summary>
    ''' A Hashtable that XmlSerializer can store (a Hashtable itself it refuses): each entry is an
    ''' item element with its String key, its value's type and the value serialized inside.
    ''' </summary>
    Public Class XmlSerializableHashtable
        Implements IXmlSerializable

        ''' <summary>
        ''' Keys are converted with CStr when written and read back from an attribute, so after a
        ''' round trip every key is a String.
        ''' </summary>
        Public InnerHashtable As New Hashtable

        Public Function GetSchema() As Schema.XmlSchema Implements IXmlSerializable.GetSchema
            ' Returning Nothing means no schema is supplied, which is the usual answer for
            ' IXmlSerializable.
            Return Nothing
        End Function

        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            For Each entry As DictionaryEntry In InnerHashtable
                ' Entries whose value is Nothing are skipped, so they are gone after a round trip.
                If entry.Value IsNot Nothing Then
                    writer.WriteStartElement("item")
                    writer.WriteAttributeString("key", CStr(entry.Key))
                    ' The assembly-qualified name lets ReadXml resolve the value's type with
                    ' Type.GetType, even when it lives in another assembly.
                    writer.WriteAttributeString("type", entry.Value.GetType().AssemblyQualifiedName)
                    Call New XmlSerializer(entry.Value.GetType()).Serialize(writer, entry.Value)
                    writer.WriteEndElement()
                End If
            Next
        End Sub

        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            ' An empty wrapper has no end tag, so the check must come before ReadStartElement
            ' consumes it; otherwise the final ReadEndElement would fail.
            Dim empty As Boolean = reader.IsEmptyElement
            reader.ReadStartElement()
            If empty Then Return
            reader.MoveToContent()
            While reader.NodeType = XmlNodeType.Element
                Dim key As String = reader.GetAttribute("key")
                ' Passing True makes an unresolvable type name throw instead of yielding Nothing.
                Dim type As Type = Type.GetType(reader.GetAttribute("type"), True)
                reader.ReadStartElement("item")
                reader.MoveToContent()
                ' Existing contents are not cleared, and a repeated key overwrites the earlier
                ' value.
                InnerHashtable(key) = New XmlSerializer(type).Deserialize(reader)
                reader.MoveToContent()
                reader.ReadEndElement()
                reader.MoveToContent()
            End While
            reader.ReadEndElement()
        End Sub
    End Class
End Namespace
