' Keeps terminology attribute types keyed by their Token in DictionaryBase's hashtable, and lets
' callers look them up by token or by 1-based position. The same data is written to XML and
' rebuilt from it through IXmlSerializable. WriteXml emits a terminologyAttributeTypes element
' holding one entry per item, each with a key child and a value child. ReadXml walks that same
' layout and refills the table through Add. Values and CopyTo expose the stored items as a live
' collection and as a typed array.
Imports Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace Base
    <Serializable()> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.TerminologyAttributeTypeDictionary")> _
    <ComVisible(True)> _
    <Guid("4EF16DC3-9B00-4483-875A-F8E5CE213781")> _
    Public Class TerminologyAttributeTypeDictionary
        Inherits System.Collections.DictionaryBase
        Implements ITerminologyAttributeTypeDictionary, IXmlSerializable

#Region "Properties"
        ''' <summary>
        ''' The key comes from value.Token. Hashtable.Add therefore throws ArgumentException for a
        ''' second type with the same token, and ArgumentNullException for a Nothing token. A
        ''' Nothing value is rejected before that, with the parameter name "value".
        ''' </summary>
        Public Sub Add(ByVal value As TerminologyAttributeType) Implements ITerminologyAttributeTypeDictionary.Add
            If value Is Nothing Then Throw New ArgumentNullException(DictionaryEntryValue)

            Me.InnerHashtable.Add(value.Token, value)
        End Sub

        Public Function Count() As Integer Implements ITerminologyAttributeTypeDictionary.Count
            Return MyBase.Count
        End Function
        Public Function Exists(ByVal key As String) As Boolean Implements ITerminologyAttributeTypeDictionary.Exists
            If key Is Nothing Then Throw New ArgumentNullException(DictionaryEntryKey)
            Return Me.Dictionary.Contains(key)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements ITerminologyAttributeTypeDictionary.GetEnumerator
            Return Dictionary.Values.GetEnumerator
        End Function

        Default Public ReadOnly Property Item(ByVal key As Object) As TerminologyAttributeType
            Get
                'The key can be 
                'The token (string) 
                'The Ordinal order ( Integer or Short)

                If key Is Nothing Then Throw New ArgumentNullException(DictionaryEntryKey)

                Dim value As TerminologyAttributeType = Nothing

                ' Type checks are exact. A String key does a token lookup and returns Nothing when
                ' the token is absent. An Integer or Short key is a position. Any other type, Long
                ' included, throws NotSupportedException.
                If key.GetType Is GetType(String) Then
                    value = CType(Me.Dictionary(key), TerminologyAttributeType)
                ElseIf key.GetType Is GetType(Integer) OrElse key.GetType Is GetType(Int16) Then
                    ' Positions are 1-based and follow the hashtable's enumeration order, not
                    ' insertion order. With three items, key 2 returns the second item enumerated,
                    ' while 0, negative numbers and 4 match nothing and return Nothing. The loop
                    ' runs to the end even after a match.
                    Dim counter As Integer = 0
                    Dim ordinal As Integer = CType(key, Integer)
                    Dim tempValue As Object
                    For Each tempValue In Me.Dictionary.Values
                        counter += 1
                        If counter = ordinal Then
                            value = CType(tempValue, TerminologyAttributeType)
                        End If
                    Next
                Else
                    Throw New NotSupportedException(My.Resources.Exceptions.KeyTypeNotSupported)
                End If

                Return value
            End Get
        End Property

#End Region

#Region "IXmlSerializable Implementation"

        Private Const DictionaryNode As String = "terminologyAttributeTypes"
        Private Const DictionaryEntry As String = "terminologyAttributeType"
        Private Const DictionaryEntryKey As String = "key"
        Private Const DictionaryEntryValue As String = "value"
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
            If reader Is Nothing Then Throw New ArgumentNullException("reader")

            'Deserialize key/value pairs to each entry
            Dim keyDeserializer As XmlSerializer = New XmlSerializer(GetType(String))
            Dim valueDeserializer As XmlSerializer = New XmlSerializer(GetType(TerminologyAttributeType))
            Dim key As String
            Dim value As TerminologyAttributeType

            ' Read moves past the start of the element that wraps this object, so the next element
            ' is the terminologyAttributeTypes node that WriteXml wrote.
            reader.Read()
            reader.ReadStartElement(DictionaryNode, "http://www.dranoto.com/schema/TMServer")
            ' Each pass consumes one entry in the order WriteXml writes it: entry start, key
            ' element, value element, entry end. MoveToContent skips whitespace so the loop test
            ' lands on the closing terminologyAttributeTypes tag.
            Do Until reader.NodeType = Xml.XmlNodeType.EndElement
                reader.ReadStartElement(DictionaryEntry, "http://www.dranoto.com/schema/TMServer")
                reader.ReadStartElement(DictionaryEntryKey, "http://www.dranoto.com/schema/TMServer")
                key = CType(keyDeserializer.Deserialize(reader), String)
                reader.ReadEndElement()


                reader.ReadStartElement(DictionaryEntryValue, "http://www.dranoto.com/schema/TMServer")
                value = CType(valueDeserializer.Deserialize(reader), TerminologyAttributeType)
                reader.ReadEndElement()

                ' The entry is stored under value.Token through Add, so a repeated token in the
                ' XML raises the same ArgumentException as a direct Add.
                Me.Add(value)
                reader.ReadEndElement()
                reader.MoveToContent()
            Loop
            reader.ReadEndElement()
        End Sub

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
            If writer Is Nothing Then Throw New ArgumentNullException("writer")

            'Create one serializer of each type 
            'Keys are strings (i.e. tokens) and Values are TerminologyAttributeType objects
            Dim keySerializer As XmlSerializer = New XmlSerializer(GetType(String))
            ' The caller has already opened the element for this object, and everything is written
            ' inside it. Keys come out in hashtable order, and each value is serialized with its
            ' own terminologyAttributeType root element inside the value node.
            Dim valueSerializer As XmlSerializer = New XmlSerializer(GetType(TerminologyAttributeType))
            Dim key As String

            'Element node for the dictionary 
            writer.WriteStartElement(DictionaryNode, "http://www.dranoto.com/schema/TMServer")
            'Serialize each key and value pair
            For Each key In Me.Dictionary.Keys
                'Element node for the current entry
                writer.WriteStartElement(DictionaryEntry, "http://www.dranoto.com/schema/TMServer")

                writer.WriteStartElement(DictionaryEntryKey, "http://www.dranoto.com/schema/TMServer")
                keySerializer.Serialize(writer, key)
                writer.WriteEndElement()

                writer.WriteStartElement(DictionaryEntryValue, "http://www.dranoto.com/schema/TMServer")
                valueSerializer.Serialize(writer, Me.Dictionary(key))
                writer.WriteEndElement()

                'Close the node for the current entry
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End Sub

#End Region

        ''' <summary>
        ''' A live view of the stored items in hashtable order, not a snapshot.
        ''' </summary>
        Public ReadOnly Property Values() As System.Collections.ICollection
            Get
                Return Dictionary.Values
            End Get
        End Property

        ''' <summary>
        ''' The array needs room for Count items starting at index; otherwise the copy throws.
        ''' </summary>
        Public Sub CopyTo(ByVal array() As TerminologyAttributeType, ByVal index As Integer)
            Me.Values.CopyTo(array, index)
        End Sub
    End Class
End Namespace
