' Names primary language IDs as Short values, and unlike the other enums here carries no COM
' attributes. Several names share one value: Romanian and Moldavian, Serbian, Croatian and
' Bosnian, and Tibetan and Dzongkha. Once stored, those names cannot be told apart, and
' Enum.ToString or Enum.GetName on such a value may return any of the names that share it. The
' values are not contiguous: numbers such as &H7B, &H7D and &H89 to &H8B have no member, so
' casting them gives an unnamed value.
Namespace Base

''' <summary>
''' The Short backing keeps each value in 16 bits. The largest member, Scottish at &amp;H91 (145),
''' is far below Short.MaxValue.
''' </summary>
Public Enum PrimaryLangID As Short

    ' Neutral - used by applications that are language neutral
    ' Invariant - default for no culture/language defined by user
    Neutral = 0
    ''' <summary>
    ''' Invariant at &amp;H7F sits among the ordinary IDs, so a range check on the value cannot
    ''' separate it from a real language; test for it explicitly.
    ''' </summary>
    Invariant = &H7F

    Arabic = &H1
    Bulgarian = &H2
    Catalan = &H3
    Chinese = &H4
    Czech = &H5
    Danish = &H6
    German = &H7
    Greek = &H8
    English = &H9
    Spanish = &HA
    Finnish = &HB
    French = &HC
    Hebrew = &HD
    Hungarian = &HE
    Icelandic = &HF
    Italian = &H10
    Japanese = &H11
    Korean = &H12
    Dutch = &H13
    Norwegian = &H14

    Polish = &H15
    Portuguese = &H16
    RhaetoRomanic = &H17
    Romanian = &H18
    ''' <summary>
    ''' Same value as Romanian: assigning Moldavian stores &amp;H18, and reading it back may give
    ''' the name Romanian.
    ''' </summary>
    Moldavian = &H18

    Russian = &H19
    ' Note that this ID is reserved for Latin and Cyrillic Serbian and
    ' might be used for the Latin Bosnian and Latin Croatian as well...
    Serbian = &H1A
    ''' <summary>
    ''' Croatian and Bosnian repeat Serbian's &amp;H1A, so a Select Case that lists more than one of
    ''' the three only ever reaches the first matching branch.
    ''' </summary>
    Croatian = &H1A
    Bosnian = &H1A

    Slovak = &H1B
    Albanian = &H1C
    Swedish = &H1D
    Thai = &H1E
    Turkish = &H1F

    Urdu = &H20
    Indonesian = &H21
    Ukrainian = &H22
    Belarusian = &H23
    Slovenian = &H24
    Estonian = &H25
    Latvian = &H26
    Lithuanian = &H27
    Tajik = &H28

    Farsi = &H29
    Vietnamese = &H2A
    Armenian = &H2B
    Azeri = &H2C
    Basque = &H2D
    Sorbian = &H2E
    Macedonian = &H2F

    Sutu = &H30

    Tsonga = &H31
    Tswana = &H32
    Venda = &H33
    Xhosa = &H34
    Zulu = &H35

    Afrikaans = &H36
    Georgian = &H37
    Faeroese = &H38
    Hindi = &H39

    Maltese = &H3A
    Sami = &H3B
    Gaelic = &H3C
    Yiddish = &H3D

    Malay = &H3E
    Kazakh = &H3F
    Kyrgyz = &H40
    Swahili = &H41

    Turkmen = &H42
    Uzbek = &H43
    Tatar = &H44

    Bengali = &H45
    Punjabi = &H46
    Gujarati = &H47
    Oriya = &H48
    Tamil = &H49
    Telugu = &H4A
    Kannada = &H4B
    Malayalam = &H4C
    Assamese = &H4D
    Marathi = &H4E
    Sanskrit = &H4F

    Mongolian = &H50
    Tibetan = &H51
    ''' <summary>
    ''' Duplicates Tibetan's &amp;H51, with the same naming ambiguity.
    ''' </summary>
    Dzongkha = &H51
    Welsh = &H52
    Khmer = &H53
    Lao = &H54
    Burmese = &H55

    Galician = &H56
    Konkani = &H57
    Manipuri = &H58
    Sindhi = &H59
    Syriac = &H5A
    Sinhalese = &H5B

    Cherokee = &H5C
    Inuktitut = &H5D

    Amharic = &H5E
    Tamazight = &H5F

    Kashmiri = &H60
    Nepali = &H61

    Frisian = &H62
    Pashto = &H63
    Filipino = &H64

    Divehi = &H65

    Edo = &H66
    Fulfulde = &H67
    Hausa = &H68
    Ibibio = &H69
    Yoruba = &H6A

    Quechua = &H6B

    NorthernSotho = &H6C

    Bashkir = &H6D
    Luxembourgish = &H6E

    Greenlandic = &H6F
    Igbo = &H70
    Kanuri = &H71
    Oromo = &H72
    Tigrigna = &H73

    Guarani = &H74
    Hawaiian = &H75
    Latin = &H76
    Somali = &H77
    Yi = &H78

    Papiamentu = &H79

    Mapudungun = &H7A

    Mohawk = &H7C

    Breton = &H7E

    Uyghur = &H80

    Maori = &H81

    Occitan = &H82

    Corsican = &H83

    Alsatian = &H84

    Sakha = &H85

    Kiche = &H86

    Kinyarwanda = &H87

    Wolof = &H88

    Dari = &H8C

    Malagasy = &H8D

    ' Scottish Gaelic
    Scottish = &H91

End Enum


End Namespace
