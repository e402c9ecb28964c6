Imports Dranoto.TMServer.Base
Imports Dranoto.TMServer.Selection
Imports Xunit

''' <summary>
''' Equality, copying and text of the exchange types and selection conditions.
''' </summary>
Public Class EqualityTests

    ''' <summary>
    ''' Builds a TerminologyPair where only the lemma text of each side is set, so two pairs can
    ''' differ only by which text sits where.
    ''' </summary>
    Private Shared Function Pair(ByVal source As String, ByVal target As String) As TerminologyPair
        Return New TerminologyPair With {.SrcLemma = New Lemma With {.Lemma = source}, .TgtLemma = New Lemma With {.Lemma = target}}
    End Function

    ''' <summary>Pairs of different values whose XOR hashes are equal.</summary>
    Public Shared Iterator Function DifferentValues() As IEnumerable(Of Object())
        ' With one object given ID 1 and "A" and the other 1 Xor collision and "B", both hashes
        ' come to 1 Xor hash("A"), because hash("B") cancels out.
        Dim collision As Integer = "A".GetHashCode() Xor "B".GetHashCode()
        ' Swapped IDs give the same XOR hash, so Equals has to compare each ID with its own
        ' counterpart.
        Yield {New File(3, 5, "a.doc"), New File(5, 3, "a.doc")}
        Yield {New Lemma With {.FileID = 3, .PrjID = 5}, New Lemma With {.FileID = 5, .PrjID = 3}}
        Yield {New LemmaAttribute("t", 1, "v") With {.AttributeID = 2}, New LemmaAttribute("t", 2, "v") With {.AttributeID = 1}}
        Yield {New Project(1, "A"), New Project(1 Xor collision, "B")}
        Yield {New UserRole With {.PermissionLevel = 1, .UserRoleId = "A"}, New UserRole With {.PermissionLevel = 1 Xor collision, .UserRoleId = "B"}}
        ' The two True flags must leave the hash unchanged, or the first assertion fails before
        ' Equals is reached.
        Yield {New ScanMatch With {.IsDeleted = True, .IsGuaranteed = True}, New ScanMatch()}
        ' Two equal matches cancel under XOR, so both results hash alike whatever their sentences
        ' are.
        Yield {New ScanResult With {.Matches = {New ScanMatch With {.SrcSentence = "a"}, New ScanMatch With {.SrcSentence = "a"}}},
               New ScanResult With {.Matches = {New ScanMatch With {.SrcSentence = "b"}, New ScanMatch With {.SrcSentence = "b"}}}}
        Yield {Pair("house", "Haus"), Pair("Haus", "house")}
    End Function

    <Theory>
    <MemberData(NameOf(DifferentValues))>
    Public Sub DifferentValuesWithEqualHashesAreNotEqual(ByVal first As Object, ByVal second As Object)
        ' The hash check comes first, so each case really tests Equals under a collision rather
        ' than merely unequal hashes.
        Assert.Equal(first.GetHashCode(), second.GetHashCode())
        Assert.False(first.Equals(second))
    End Sub

    <Fact>
    Public Sub DictionariesCopyTheirValuesToATypedArray()
        Dim results As New MemoryResultDictionary()
        Dim result As New MemoryResult()
        results.Add("p1", result)
        ' Upper bound 0 gives a one-element array, just enough for the single entry.
        Dim resultArray(0) As MemoryResult
        results.CopyTo(resultArray, 0)
        ' Assert.Same shows that CopyTo puts the stored reference into the array, not a copy of
        ' it.
        Assert.Same(result, resultArray(0))

        Dim attributes As New LemmaAttributeDictionary()
        Dim attribute As New LemmaAttribute("Note", "checked")
        attributes.Add(attribute)
        Dim attributeArray(0) As LemmaAttribute
        attributes.CopyTo(attributeArray, 0)
        Assert.Same(attribute, attributeArray(0))
    End Sub

    <Fact>
    Public Sub UnsetValuesAreDescribedAndCompared()
        ' A Nothing value is written as nothing after the " = " separator.
        Assert.Equal("Note = ", New LemmaAttribute("Note", Nothing).ToString())
        Assert.Equal("gen (Gender)", CObj(New TerminologyAttributeType With {.Token = "gen", .Name = "Gender"}).ToString())

        Dim criterion As New Criterion("Client", "Client shown", DataType.String, EntryType.TranslationMemory, {ComparisonOperatorEnum.Equals})
        Dim unset As New SelectedCriterion(criterion) With {.[Operator] = ComparisonOperatorEnum.Equals}
        ' An unset Value differs from "ACME" but equals another unset Value with the same
        ' criterion and operator.
        Assert.False(unset.Equals(New SelectedCriterion(criterion) With {.[Operator] = ComparisonOperatorEnum.Equals, .Value = "ACME"}))
        Assert.True(unset.Equals(New SelectedCriterion(criterion) With {.[Operator] = ComparisonOperatorEnum.Equals}))
    End Sub

End Class
