Namespace Base

''' <summary>
''' The sub-language part of a Windows language identifier (the 6 bits above the primary language),
''' stored as Short like PrimaryLangID. Only the values that the code names are named here.
''' </summary>
Public Enum SubLangID As Short

    ' Neutral - language neutral
    ' Default - the default sub-language of the primary language
    Neutral = &H0
    [Default] = &H1

End Enum

End Namespace
