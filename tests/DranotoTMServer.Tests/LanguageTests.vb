Imports Dranoto.TMServer.Base
Imports Xunit

''' <summary>
''' Language ids, number separators and word lengths by language.
''' </summary>
Public Class LanguageTests

    <Fact>
    Public Sub GermanLanguageIdSplitsAndFormatsNumbers()
        ' 1031 = 1 << 10 Or 7: the Default sub-language 1 sits above the ten bits that hold the
        ' German primary id 7.
        Dim langID As Integer = Language.MakeLangID(PrimaryLangID.German, SubLangID.Default)
        Dim german As New Language(langID, "German")

        Assert.Equal(1031, langID)
        Assert.Equal(PrimaryLangID.German, german.GetPrimaryLangID())
        Assert.Equal(SubLangID.Default, german.GetSubLangID())
        Assert.Equal(",", german.NumberDecimalSeparator)
        Assert.Equal(".", german.NumberGroupSeparator)
        Assert.Equal({3}, german.NumberGroupSizes)
        ' Only the culture's own decimal separator counts, so ".5" is refused for German.
        Assert.True(german.StartsWithDecimalSeparator(",5"))
        Assert.False(german.StartsWithDecimalSeparator(".5"))
        Assert.True(german.StartsWithThousandSeparator(".000"))
        ' Three characters per word here, against one for 1041 (Japanese) below.
        Assert.Equal(3, german.MinCharsPerWord())
    End Sub

    <Theory>
    <InlineData(PrimaryLangID.English, 2, 2057)>
    <InlineData(PrimaryLangID.Invariant, 0, 127)>
    Public Sub LangIdIsSubLanguageAboveTenPrimaryBits(ByVal primary As PrimaryLangID, ByVal subLang As Integer, ByVal expected As Integer)
        ' English 9 with sub-language 2 gives 2 << 10 Or 9 = 2057; Invariant is 127 with
        ' sub-language 0.
        Assert.Equal(expected, Language.MakeLangID(primary, subLang))
        Assert.Equal(expected, Language.MakeLangID(primary, CType(subLang, SubLangID)))
        Assert.Equal(primary, Language.GetPrimaryLangID(expected))
        Assert.Equal(CType(subLang, SubLangID), Language.GetSubLangID(expected))
        ' Bits above the 16-bit language id, here &H20000, are dropped by LangIDFromLcid.
        Assert.Equal(expected, Language.LangIDFromLcid(&H20000 Or expected))
    End Sub

    <Theory>
    <InlineData(-1)>
    <InlineData(64)>
    Public Sub SubLanguageOutsideSixBitsIsRefused(ByVal subLang As Integer)
        ' -1 and 64 fall outside the range 0 to 63, the values that fit in six bits above the
        ' primary id.
        Dim ex = Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Language.MakeLangID(PrimaryLangID.German, subLang))
        Assert.Equal("SubLangID", ex.ParamName)
        Assert.StartsWith("Language does not have sub-language.", ex.Message)
    End Sub

    <Fact>
    Public Sub ShortWordsCountInEastAsianLanguages()
        Assert.Equal(1, Language.MinCharsPerWord(1041))
    End Sub

    <Theory>
    <InlineData(1033, ".", ",")>
    <InlineData(&HFC07, ",", ".")>
    Public Sub SeparatorsComeFromTheCultureOrItsPrimaryLanguage(ByVal langID As Integer, ByVal decimalSeparator As String, ByVal groupSeparator As String)
        ' &HFC07 is primary id 7 with sub-language 63, and the expected separators are German's,
        ' taken from the primary language.
        Assert.Equal(decimalSeparator, Language.GetNumberDecimalSeparator(langID))
        Assert.Equal(groupSeparator, Language.GetNumberGroupSeparator(langID))
    End Sub

    <Fact>
    Public Sub NoBreakSpaceGroupSeparatorAlsoAcceptsAPlainSpace()
        Dim french As Integer = 1036
        Dim separator As String = Language.GetNumberGroupSeparator(french)
        Assert.True(Language.StartsWithThousandSeparator(separator & "000", french))
        ' A plain space is accepted only when the culture's group separator is the no-break space,
        ' character 160.
        Assert.Equal(AscW(separator) = 160, Language.StartsWithThousandSeparator(" 000", french))
        Assert.False(Language.StartsWithThousandSeparator("000", french))
    End Sub

End Class
