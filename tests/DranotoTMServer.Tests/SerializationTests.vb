Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Base
Imports Xunit

''' <summary>
''' The exchange types as SOAP carries them (XmlSerializer) and as .NET Remoting carries
''' them (binary serialization).
''' </summary>
Public Class SerializationTests

    ''' <summary>
    ''' Serializes to a string and reads it back with the same serializer. The optional ByRef
    ''' parameter hands the XML text to the caller, so element names and the namespace can be
    ''' inspected.
    ''' </summary>
    Friend Shared Function XmlRoundTrip(Of T)(ByVal value As T, Optional ByRef xml As String = Nothing) As T
        Dim serializer As New XmlSerializer(GetType(T))
        Using writer As New StringWriter()
            serializer.Serialize(writer, value)
            xml = writer.ToString()
        End Using
        ' Reading back from the captured text gives a separate instance that holds only what the
        ' XML carried.
        Using reader As New StringReader(xml)
            Return DirectCast(serializer.Deserialize(reader), T)
        End Using
    End Function

    Friend Shared Function BinaryRoundTrip(Of T)(ByVal value As T) As T
        Dim formatter As New BinaryFormatter()
        Using stream As New MemoryStream()
            formatter.Serialize(stream, value)
            ' The stream must be rewound, because Deserialize reads from the current position,
            ' which is at the end after Serialize.
            stream.Position = 0
            Return DirectCast(formatter.Deserialize(stream), T)
        End Using
    End Function

    Private Shared Function NewLemma(ByVal text As String, ByVal langID As Integer) As Lemma
        ' The language id is split into primary and sub ids through the Language helpers. A later
        ' check reads it back through LangID, so it must recombine to the same value.
        Dim result As New Lemma With {.Lemma = text, .Id = 7, .PrimaryLang = Language.GetPrimaryLangID(langID), .SubLang = Language.GetSubLangID(langID)}
        ' Two attributes with different value types, text and an integer, make the round trip keep
        ' each attribute's type.
        result.Attributes.Add(New LemmaAttribute("Note", "checked"))
        result.Attributes.Add(New LemmaAttribute("Count", 3))
        Return result
    End Function

    <Fact>
    Public Sub ScanInfoTravelsAsXmlInTheTMServerNamespace()
        Dim info As New ScanInfo With {.Client = "ACME", .Subject = "Law", .SrcLangID = 1031, .TgtLangID = 1033,
                                       .SrcSentence = "Der Vertrag gilt.", .MinScore = 70, .UseWildcards = True,
                                       .PreSourceSentences = {"Erster Satz."}, .SrcSentenceIndex = "local only"}
        Dim xml As String = Nothing
        Dim copy As ScanInfo = XmlRoundTrip(info, xml)

        Assert.Contains("<ScanInfo", xml)
        ' The root element and its default namespace are part of the wire format that SOAP clients
        ' depend on.
        Assert.Contains("xmlns=""http://www.dranoto.com/schema/TMServer""", xml)
        Assert.Equal("ACME", copy.Client)
        Assert.Equal("Law", copy.Subject)
        Assert.Equal(1031, copy.SrcLangID)
        Assert.Equal(1033, copy.TgtLangID)
        Assert.Equal("Der Vertrag gilt.", copy.SrcSentence)
        ' MinScore is a Short. The expected value is CShort(70), because an Integer 70 would not
        ' compare equal in Assert.Equal.
        Assert.Equal(CShort(70), copy.MinScore)
        Assert.True(copy.UseWildcards)
        Assert.Equal({"Erster Satz."}, copy.PreSourceSentences)
        Assert.Equal("", copy.SrcSentenceIndex)
    End Sub

    <Fact>
    Public Sub EveryTypeOfTheServiceContractSerializesBothWays()
        Dim types As New List(Of Type)
        ' Collects every type that appears in an IService method signature: each return type, with
        ' an array unwrapped to its element type, and each parameter type.
        For Each method As Reflection.MethodInfo In GetType(Dranoto.TMServer.Design.IService).GetMethods()
            types.Add(If(method.ReturnType.IsArray, method.ReturnType.GetElementType(), method.ReturnType))
            types.AddRange(From p In method.GetParameters() Select p.ParameterType)
        Next
        ' Distinct drops repeats and primitives are skipped. Every remaining type needs a public
        ' parameterless constructor, because Activator.CreateInstance is used to build it.
        For Each type As Type In types.Distinct().Where(Function(t) Not t.IsPrimitive)
            Dim value As Object = Activator.CreateInstance(type)
            Dim serializer As New XmlSerializer(type)
            Using writer As New StringWriter()
                serializer.Serialize(writer, value)
                Using reader As New StringReader(writer.ToString())
                    ' Only the result's type is checked, not its contents. This catches types that
                    ' cannot be serialized or cannot be rebuilt.
                    Assert.IsType(type, serializer.Deserialize(reader))
                End Using
            End Using
            ' The binary path also needs each type to be marked serializable, which XmlSerializer
            ' does not require.
            Assert.IsType(type, BinaryRoundTrip(value))
        Next
    End Sub

    <Fact>
    Public Sub LookupResultWithMatchesRoundTrips()
        ' Both lemmas carry attribute dictionaries, so nested dictionaries inside a match are
        ' exercised.
        Dim pair As New TerminologyPair With {.SrcLemma = NewLemma("Vertrag", 1031), .TgtLemma = NewLemma("contract", 1033), .UserNick = "ann"}
        Dim result As New LookupResult With {.Matches = {New LookupMatch With {.Score = 0.9, .Pair = pair}}, .ProxyId = "p1"}

        Dim copy As LookupResult = XmlRoundTrip(result)
        ' The original and the copy are distinct instances, so this relies on LookupResult
        ' comparing by value.
        Assert.Equal(result, copy)
        Assert.Equal(1, copy.Count)
        Assert.Equal(0.9, copy.Matches(0).Score)
        Dim tgt As Lemma = copy.Matches(0).Pair.TgtLemma
        Assert.Equal(1033, tgt.LangID)
        ' Attributes are found by name and read through typed getters, so each must come back with
        ' its original type.
        Assert.Equal("checked", tgt.Attributes.Item("Note").GetValueAsString())
        Assert.Equal(3, tgt.Attributes.Item("Count").GetValueAsInteger())

        Assert.Equal(result, BinaryRoundTrip(result))
    End Sub

    <Fact>
    Public Sub TerminologyAttributeTypeDictionaryRoundTrips()
        Dim types As New TerminologyAttributeTypeDictionary()
        types.Add(New TerminologyAttributeType With {.Token = "gen", .Name = "Gender", .DataType = AttributeDataType.Enumerated,
                                                    .CategoryValues = {New Category With {.CategoryID = 1, .Name = "masculine", .Token = "m"}}})
        types.Add(New TerminologyAttributeType With {.Token = "note", .Name = "Note"})

        Dim copy As TerminologyAttributeTypeDictionary = XmlRoundTrip(types)
        Assert.Equal(2, copy.Count())
        Assert.Equal(types("gen"), copy("gen"))
        Assert.Equal("masculine", copy("gen").CategoryValues(0).Name)
        Assert.Equal(types("note"), copy("note"))
        ' An empty dictionary must round-trip to an empty one rather than fail.
        Assert.Equal(0, XmlRoundTrip(New TerminologyAttributeTypeDictionary()).Count())

        ' The binary copy is checked through one key, which shows the keyed lookup survives too.
        Assert.Equal(types("gen"), BinaryRoundTrip(types)("gen"))
    End Sub

    <Fact>
    Public Sub LemmaAttributeDictionaryRoundTripsAsRootAndAsMember()
        Dim lemma As Lemma = NewLemma("Vertrag", 1031)
        Dim copy As Lemma = XmlRoundTrip(lemma)
        Assert.Equal(lemma.Attributes, copy.Attributes)
        ' The dictionary is round-tripped both inside a Lemma and as the root element of its own
        ' document.
        Assert.Equal(lemma.Attributes, XmlRoundTrip(lemma.Attributes))
        ' A Lemma with no attributes comes back with an empty collection that can still be
        ' counted.
        Assert.Equal(0, XmlRoundTrip(New Lemma()).Attributes.Count())
    End Sub

    <Fact>
    Public Sub TerminologyRelationRoundTrips()
        ' Every field holds a distinct value, so a swapped or dropped field shows up.
        Dim relation As New TerminologyRelation With {.RelationID = 2, .SrcLemmaID = 3, .TgtLemmaID = 4, .DateStamp = #1/2/2020#, .UserNick = "ann", .PermissionLevel = 5}
        Dim copy As TerminologyRelation = XmlRoundTrip(relation)
        Assert.Equal({2, 3, 4, 5}, {copy.RelationID, copy.SrcLemmaID, copy.TgtLemmaID, copy.PermissionLevel})
        Assert.Equal(#1/2/2020#, copy.DateStamp)
        Assert.Equal("ann", copy.UserNick)
    End Sub

    <Fact>
    Public Sub ProjectTranslationPairsCarryTheirInterfaceTypedPairs()
        Dim pairs As New ProjectTranslationPairs With {.Client = "ACME", .PrjID = 4}
        Dim first As New BaseTranslationPair With {.SrcSentence = "Hallo", .TgtSentence = "Hello", .SrcLangID = 1031, .TgtLangID = 1033}
        ' SetPairs stores a concrete BaseTranslationPair, which is later read back as a
        ' TranslationPair, so both serializers must keep the concrete type.
        pairs.SetPairs({first})

        Dim viaXml As ProjectTranslationPairs = XmlRoundTrip(pairs)
        Dim viaBinary As ProjectTranslationPairs = BinaryRoundTrip(pairs)
        ' The same assertions run over the XML copy and the binary copy.
        For Each copy As ProjectTranslationPairs In {viaXml, viaBinary}
            Assert.Equal(1, copy.Count())
            Assert.Equal("ACME", copy.Client)
            Dim pair As TranslationPair = copy.GetTranslationPair(0)
            Assert.Equal("Hello", pair.TgtSentence)
            Assert.Equal(1031, pair.SrcLangID)
        Next
    End Sub

End Class
