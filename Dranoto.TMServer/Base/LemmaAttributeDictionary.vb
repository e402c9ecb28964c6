' Stores a lemma's attributes in a DictionaryBase keyed by each attribute's AttributeToken. It
' supplies its own XML form through IXmlSerializable, because XmlSerializer does not handle
' IDictionary types. WriteXml emits a lemmaAttributes element with one lemmaAttribute entry per
' item. Each entry holds a key element with the token serialized as a string and a value element
' with the serialized LemmaAttribute. ReadXml consumes the same shape and re-adds each entry
' through Add, so keys are rebuilt from each attribute's token. Equality and hashing do not depend
' on the order of entries.
Imports System.Xml
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design
Namespace Base
<System.Serializable()> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("Dranoto_TMServer_Base.LemmaAttributeDictionary")> _
<System.Runtime.InteropServices.Guid("BED868C1-7337-4893-8499-F9927391DAF8")> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class LemmaAttributeDictionary
    Inherits System.Collections.DictionaryBase
    Implements ILemmaAttributeDictionary, IXmlSerializable

#Region "Fields"
    ''' <summary>
    ''' These names must be the same in ReadXml and WriteXml, and every element uses the TMServer
    ''' schema namespace.
    ''' </summary>
    Private Const DictionaryNode As String = "lemmaAttributes"
    Private Const DictionaryEntry As String = "lemmaAttribute"
    Private Const DictionaryEntryKey As String = "key"
    Private Const DictionaryEntryValue As String = "value"
#End Region

#Region "Properties"
    Public ReadOnly Property Values() As System.Collections.ICollection
        Get
            ' Comes from the underlying Hashtable, so its order is unspecified and has nothing to
            ' do with insertion order.
            Return MyBase.Dictionary.Values
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub Add(ByVal value As LemmaAttribute) Implements ILemmaAttributeDictionary.Add
        If value Is Nothing Then Throw New System.ArgumentNullException("value")
        ' The key is the token at the moment of adding; changing the token later does not re-key
        ' the entry. A duplicate token throws ArgumentException.
        Me.Dictionary.Add(value.AttributeToken, value)
    End Sub
    Public Function Count() As Integer Implements ILemmaAttributeDictionary.Count
        Return Me.Dictionary.Count
    End Function
    Public Function Exists(ByVal Key As String) As Boolean Implements ILemmaAttributeDictionary.Exists
        Return Me.Dictionary.Contains(Key)
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements ILemmaAttributeDictionary.GetEnumerator
        ' Enumerates LemmaAttribute values rather than the DictionaryEntry pairs that
        ' DictionaryBase enumerates.
        Return Me.Dictionary.Values.GetEnumerator
    End Function
    Public ReadOnly Property Item(ByVal Key As String) As LemmaAttribute
        Get
            ' A missing key returns Nothing instead of throwing, and Equals relies on this.
            Return DirectCast(Me.Dictionary(Key), LemmaAttribute)
        End Get
    End Property
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Sub CopyTo(ByVal array() As LemmaAttribute, ByVal index As Integer)
        ' Copies values in the same unspecified order as Values; the array needs room for Count
        ' items starting at index.
        Me.Dictionary.Values.CopyTo(array, index)
    End Sub
#End Region

#Region "IXmlSerializable"
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        ' Returning Nothing is the usual answer for IXmlSerializable; this class supplies no
        ' schema.
        Return Nothing
    End Function
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        If reader Is Nothing Then Throw New ArgumentNullException("reader")
        Dim AttributeKey As String
        Dim AttributeValue As LemmaAttribute
        Dim KeySerializer, ValueSerializer As XmlSerializer
        Dim i As Integer
        Dim NodeType As XmlNodeType
        Dim Nodes As XmlNode()

        'Begin the Dictionary node.
        KeySerializer = New XmlSerializer(GetType(String))
        ValueSerializer = New XmlSerializer(GetType(LemmaAttribute))
        ' The reader starts on the element that wraps this dictionary. Read steps inside it so the
        ' lemmaAttributes start tag can be consumed, and the final ReadEndElement closes that
        ' wrapper.
        reader.Read()
        reader.ReadStartElement(DictionaryNode, "http://www.dranoto.com/schema/TMServer")

        ' WriteXml writes an empty dictionary as a self-closing lemmaAttributes element. After
        ' reading it, the reader is already on the wrapper's end tag, so the loop and its
        ' ReadEndElement are both skipped.
        If reader.NodeType <> XmlNodeType.EndElement Then
            'Deserialize while the node is not an end element.
            Do While reader.NodeType <> XmlNodeType.EndElement

                ' Each entry is expected in this order: lemmaAttribute, key containing a string
                ' element, then value containing a lemmaAttribute element.
                reader.ReadStartElement(DictionaryEntry, "http://www.dranoto.com/schema/TMServer")
                'Deserialize the Key element.
                reader.ReadStartElement(DictionaryEntryKey, "http://www.dranoto.com/schema/TMServer")
                AttributeKey = DirectCast(KeySerializer.Deserialize(reader), String)
                reader.ReadEndElement()

                'Deserialize the Value element.
                reader.ReadStartElement(DictionaryEntryValue, "http://www.dranoto.com/schema/TMServer")
                ' Reads a complete lemmaAttribute root element, as ValueSerializer.Serialize in
                ' WriteXml writes it.
                AttributeValue = DirectCast(ValueSerializer.Deserialize(reader), LemmaAttribute)
                ' A value whose type XmlSerializer could not tell comes back as an XmlNode array.
                ' The first XmlText node's text becomes a string value; for example a value
                ' element with text abc becomes "abc". If there is no text node, the array is
                ' kept.
                If IsArray(AttributeValue.Value) AndAlso AttributeValue.Value.GetType Is GetType(XmlNode()) Then
                    Nodes = DirectCast(AttributeValue.Value, XmlNode())
                    For i = Nodes.GetLowerBound(0) To Nodes.GetUpperBound(0)
                        If Nodes(i).GetType Is GetType(XmlText) Then
                            AttributeValue.Value = Nodes(i).InnerText
                            Exit For
                        End If
                    Next
                End If
                ' Closes value. The next ReadEndElement closes lemmaAttribute, and MoveToContent
                ' skips whitespace so the loop test sees the next entry or the closing tag.
                reader.ReadEndElement()

                'Add AttributeValue to the dictionary.
                Me.Add(AttributeValue)

                reader.ReadEndElement()

                NodeType = reader.MoveToContent()
            Loop

            ' Closes lemmaAttributes; the ReadEndElement after it closes the wrapper opened by the
            ' first Read.
            reader.ReadEndElement()
        End If

        'Conclude the Dictionary node.
        reader.ReadEndElement()
    End Sub
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        If writer Is Nothing Then Throw New ArgumentNullException("writer")
        Dim DictionaryKey As String
        Dim KeySerializer, ValueSerializer As XmlSerializer
        KeySerializer = New XmlSerializer(GetType(String))
        ValueSerializer = New XmlSerializer(GetType(LemmaAttribute))

        'Begin the Dictionary node.
        writer.WriteStartElement(DictionaryNode, "http://www.dranoto.com/schema/TMServer")
        'For every element in the dictionary, serialize the entry.
        For Each DictionaryKey In Me.Dictionary.Keys
            writer.WriteStartElement(DictionaryEntry, "http://www.dranoto.com/schema/TMServer")
            'Write the key element.
            writer.WriteStartElement(DictionaryEntryKey, "http://www.dranoto.com/schema/TMServer")
            KeySerializer.Serialize(writer, DictionaryKey)
            writer.WriteEndElement()

            'Write the value element.
            writer.WriteStartElement(DictionaryEntryValue, "http://www.dranoto.com/schema/TMServer")
            ' Writes a full lemmaAttribute element, which ReadXml reads back with the same
            ' serializer type.
            ValueSerializer.Serialize(writer, Me.Dictionary(DictionaryKey))
            writer.WriteEndElement()

            'Conclude the Attribute node.
            writer.WriteEndElement()

        Next

        'Conclude the Dictionary node.
        writer.WriteEndElement()
    End Sub
#End Region

#Region "Overrides"
    Public Overrides Function GetHashCode() As Integer
        Dim HashCode As Integer
        ' XOR does not depend on order, which matches Equals. An empty dictionary hashes to 0.
        For Each Attribute As LemmaAttribute In Me.Dictionary.Values
            If Not Attribute Is Nothing Then
                HashCode = HashCode Xor Attribute.GetHashCode
            End If
        Next
        Return HashCode
    End Function
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim Dictionary As LemmaAttributeDictionary
        Dim Result As Boolean
        Dim CompairedAttribute As LemmaAttribute

        If Not obj Is Nothing AndAlso obj.GetType() Is GetType(LemmaAttributeDictionary) Then
            Dictionary = DirectCast(obj, LemmaAttributeDictionary)
            ' With equal counts, each attribute here must have an equal attribute under its token
            ' in the other dictionary. Item returns Nothing for a missing token, and that case
            ' sets the result to False. Two empty dictionaries compare equal.
            If Dictionary.Count() = Me.Count() Then
                Result = True
                For Each Attribute As LemmaAttribute In Me.Values
                    CompairedAttribute = Dictionary.Item(Attribute.AttributeToken)
                    If Not CompairedAttribute Is Nothing Then
                        If Not Attribute.Equals(CompairedAttribute) Then
                            Result = False
                            Exit For
                        End If
                    Else
                        Result = False
                        Exit For
                    End If
                Next
            End If
        End If

        Return Result
    End Function
    Public Overrides Function ToString() As String
        ' Produces "Count: n" followed by each attribute's AttributeID, not its token, on its own
        ' line.
        Dim Result As String = "Count: " & Me.Count.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim Str As New System.Text.StringBuilder
        For Each Attribute As LemmaAttribute In Me.Values
            Str.Append(System.Environment.NewLine & Attribute.AttributeID.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next

        Return Result & Str.ToString
    End Function
#End Region

End Class
End Namespace
