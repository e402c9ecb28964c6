' Describes filter criteria for selecting entries. UIControl picks the input control for a value,
' KnownCriteria gives each recognised criterion a number, and ICriterion carries a criterion's
' metadata and its allowed comparison operators.
Imports Dranoto.TMServer.Base
Namespace Selection
Public Enum UIControl As Integer
    None = 0
    TextBox = 1
    DropDownList = 2
    DateTimePicker = 3
End Enum

''' <summary>
''' Each member has an explicit integer code, so inserting a member mid-list would shift the codes
''' of the members after it.
''' </summary>
Public Enum KnownCriteria As Integer
    TerminologyEntryID = 0
    TranslationMemoryEntryID = 1
    ProjectId = 2
    ProjectName = 3
    SourceLang = 4
    TargetLang = 5
    SourceSentence = 6
    TargetSentence = 7
    Client = 8
    Subject = 9
    SourceDate = 10
    TargetDate = 11
    SourceUserNick = 12
    TargetUserNick = 13
    UserNick = 14
    SrcLemma = 15
    TgtLemma = 16
    Datestamp = 17
    BrowsingLangIsSource = 18
End Enum

Public Interface ICriterion
    Inherits System.ICloneable
    Property Name() As String
    Property DisplayName() As String
    Property AppliesTo() As EntryType
    Property ValueDataType() As DataType
    Property DisplayControl() As UIControl
    Property Operators() As ComparisonOperatorEnum()
    Property AttributeTokens() As TerminologyAttributeType()
    ''' <summary>
    ''' Shadows redeclares these Object members so that implementers must supply them, and Clone
    ''' returns ICriterion instead of Object.
    ''' </summary>
    Shadows Function ToString() As String
    Shadows Function Equals(ByVal obj As Object) As Boolean
    Shadows Function GetHashCode() As Integer
    Shadows Function [GetType]() As System.Type
    Shadows Function Clone() As ICriterion
    Property IsLanguageCriterion() As Boolean
End Interface
End Namespace
