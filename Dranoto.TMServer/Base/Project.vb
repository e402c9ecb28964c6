Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base
''' <summary>
''' Project record. Equality and hashing use PrjID and PrjTitle; sorting uses PrjTitle alone.
''' </summary>
<Serializable(), ComVisible(True), Guid("7C9D1DC8-DD51-44C5-9C8E-2B4A6B00A6CC"), XmlRoot(ElementName:="Project", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False), ProgId("Dranoto_TMServer_Base.Project"), ClassInterface(ClassInterfaceType.None)> Public Class Project
    Implements Design.IProject, System.IComparable

#Region "Constructors"
    'Constructors
    Public Sub New()
        ' Field initializers have already run when this executes, so a project built this way has
        ' PrjID Int32.MinValue, empty title, subject and client, DueDate Date.MinValue, Closed
        ' False and SrcLangID 0.
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Sets only the two fields that Equals and GetHashcode read, so two projects built with the
    ''' same ID and title are equal even if their other fields are changed later.
    ''' </summary>
    Public Sub New( _
    ByVal PrjID As Integer, ByVal PrjTitle As String)
        MyBase.New()
        ' Me is required because the parameters share the property names; an unqualified PrjID =
        ' PrjID would only assign the parameter to itself and leave the field at Int32.MinValue.
        Me.PrjID = PrjID
        Me.PrjTitle = PrjTitle
    End Sub
    ''' <summary>
    ''' No argument is validated: a Nothing title, subject or client is stored as given, and a
    ''' Nothing title then drops out of GetHashcode and sorts first in CompareTo.
    ''' </summary>
    Public Sub New( _
    ByVal PrjID As Integer, ByVal PrjTitle As String, ByVal SrcLangID As Integer, _
    ByVal Subject As String, ByVal Client As String, ByVal DueDate As Date, _
    ByVal Closed As Boolean)
        MyBase.New()
        Me.PrjID = PrjID
        Me.PrjTitle = PrjTitle
        Me.SrcLangID = SrcLangID
        Me.Subject = Subject
        Me.Client = Client
        ' Pass Date.MinValue to keep the same value the shorter constructors leave in place.
        Me.DueDate = DueDate
        Me.Closed = Closed
    End Sub
#End Region

    ''' <summary>
    ''' Int32.MinValue is the ID until one is assigned.
    ''' </summary>
    Private m_PrjID As Integer = Int32.MinValue
    ''' <summary>
    ''' PrjID feeds GetHashcode and Equals. Changing it while the project is a key in a Hashtable or
    ''' similar hashed collection leaves the entry under the old hash, so later lookups miss it.
    ''' </summary>
    Public Property PrjID() As Integer Implements Design.IProject.PrjID
        Get
            Return Me.m_PrjID
        End Get
        Set(ByVal Value As Integer)
            Me.m_PrjID = Value
        End Set
    End Property

    ''' <summary>
    ''' Starting from String.Empty rather than Nothing means a default project's title hash is XORed
    ''' into GetHashcode. It also means a default project is not equal to one whose title was set to
    ''' Nothing, because String.Equals(Nothing, "") is False.
    ''' </summary>
    Private m_PrjTitle As String = String.Empty
    Public Property PrjTitle() As String Implements Design.IProject.PrjTitle
        Get
            Return Me.m_PrjTitle
        End Get
        Set(ByVal Value As String)
            ' Accepts Nothing. Like PrjID, changing the title alters the hash and the sort
            ' position of an already stored project.
            Me.m_PrjTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Not part of equality, hashing or ordering, so two projects that differ only in language are
    ''' equal.
    ''' </summary>
    Private m_SrcLangID As Integer
    Public Property SrcLangID() As Integer Implements Design.IProject.SrcLangID
        Get
            Return Me.m_SrcLangID
        End Get
        Set(ByVal Value As Integer)
            Me.m_SrcLangID = Value
        End Set
    End Property

    Private m_Subject As String = String.Empty
    Public Property Subject() As String Implements Design.IProject.Subject
        Get
            Return Me.m_Subject
        End Get
        Set(ByVal Value As String)
            Me.m_Subject = Value
        End Set
    End Property

    Private m_Client As String = String.Empty
    Public Property Client() As String Implements Design.IProject.Client
        Get
            Return Me.m_Client
        End Get
        Set(ByVal Value As String)
            Me.m_Client = Value
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue stands for no due date. Equality and hashing ignore DueDate, so it can be
    ''' changed freely on a stored project.
    ''' </summary>
    Private m_DueDate As Date = Date.MinValue
    Public Property DueDate() As Date Implements Design.IProject.DueDate
        Get
            Return Me.m_DueDate
        End Get
        Set(ByVal Value As Date)
            Me.m_DueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Closed is likewise outside equality and ordering.
    ''' </summary>
    Private m_Closed As Boolean = False
    Public Property Closed() As Boolean Implements Design.IProject.Closed
        Get
            Return Me.m_Closed
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Closed = Value
        End Set
    End Property

    ''' <summary>
    ''' PrjID hash XOR title hash. A null title leaves only the ID part. Other fields such as Client
    ''' or DueDate do not affect it.
    ''' </summary>
    Public Overrides Function GetHashcode() As Integer
        ' Int32.GetHashCode returns the value itself, so PrjID 5 with a Nothing title hashes to 5.
        ' With a title, the result is 5 Xor the title's string hash.
        GetHashcode = Me.PrjID.GetHashCode
        If Me.PrjTitle Is Nothing = False Then
            GetHashcode = GetHashcode Xor Me.PrjTitle.GetHashCode
        End If
    End Function

    ''' <summary>
    ''' PrjID and PrjTitle must match, and only the exact type Project qualifies.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Checking the exact type keeps Equals symmetric. A subclass instance is rejected here,
        ' just as this instance would be rejected by a subclass that checks its own type.
        If obj Is Nothing OrElse obj.GetType IsNot GetType(Project) Then Return False
        Dim Other As Project = DirectCast(obj, Project)
        ' The shared String.Equals is ordinal and case-sensitive and takes Nothing on either side.
        ' ID 5 "Alpha" and ID 5 "alpha" are therefore unequal, while two Nothing titles with the
        ' same ID are equal.
        If Other.PrjID <> Me.PrjID OrElse Not String.Equals(Other.PrjTitle, Me.PrjTitle) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Orders by title with String.Compare, which is case- and culture-sensitive; a Nothing title
    ''' sorts first. Projects with the same title compare as 0 even when their IDs differ. The
    ''' argument must be a Project, or DirectCast throws.
    ''' </summary>
    Public Function CompareTo(ByVal x As Object) As Integer _
    Implements System.IComparable.CompareTo
        ' Nothing passes DirectCast as Nothing, and the next line then throws
        ' NullReferenceException on theProject.PrjTitle. Any other non-Project type throws
        ' InvalidCastException here.
        Dim theProject As Project = DirectCast(x, Project)
        ' Returns a negative, zero or positive value. "Alpha" against "Beta" gives a negative
        ' result, so Alpha sorts first in an ascending sort.
        Return String.Compare(Me.PrjTitle, theProject.PrjTitle)
    End Function
End Class

''' <summary>
''' Project statistics broken down by match category. Every category starts as its own empty
''' instance, so it can be read without a null check until a setter stores Nothing.
''' </summary>
Public Class ProjectDetailedStatistics

    ''' <summary>
    ''' Every field initializer creates a separate instance, so updating one category's statistics
    ''' never changes another category.
    ''' </summary>
    Private m_Total As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Total() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Total
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            ' Storing Nothing here makes the getter return Nothing, and callers then need a null
            ' check for this category.
            Me.m_Total = Value
        End Set
    End Property

    Private m_Duplicate As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Duplicate() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Duplicate
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Duplicate = Value
        End Set
    End Property

    Private m_Guaranteed As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Guaranteed() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Guaranteed
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Guaranteed = Value
        End Set
    End Property

    Private m_Exact As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Exact() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Exact
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Exact = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared like every other category. Nothing in this class ties the categories to each other
    ''' or to Total, so any sums must be kept consistent by the code that fills them.
    ''' </summary>
    Private m_Propagated As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Propagated() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Propagated
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Propagated = Value
        End Set
    End Property

    ''' <summary>
    ''' Read together, the four fuzzy property names form adjacent score bands from 50 to 99 with no
    ''' overlap. This class does not check which band a value belongs in.
    ''' </summary>
    Private m_Fuzzy95To99 As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Fuzzy95To99() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Fuzzy95To99
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Fuzzy95To99 = Value
        End Set
    End Property

    Private m_Fuzzy85To94 As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Fuzzy85To94() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Fuzzy85To94
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Fuzzy85To94 = Value
        End Set
    End Property

    Private m_Fuzzy75To84 As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Fuzzy75To84() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Fuzzy75To84
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Fuzzy75To84 = Value
        End Set
    End Property

    Private m_Fuzzy50To74 As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Fuzzy50To74() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Fuzzy50To74
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Fuzzy50To74 = Value
        End Set
    End Property

    Private m_NoMatch As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property NoMatch() As ProjectMatchTypeStatistics
        Get
            Return Me.m_NoMatch
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_NoMatch = Value
        End Set
    End Property

    Private m_Locked As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Locked() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Locked
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Locked = Value
        End Set
    End Property

    Private m_DoNotSend As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property DoNotSend() As ProjectMatchTypeStatistics
        Get
            Return Me.m_DoNotSend
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_DoNotSend = Value
        End Set
    End Property

    ''' <summary>
    ''' The twelve category fields are filled by their initializers before this body runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Per-file statistics. Total starts as an empty instance, while Progress and RemainingDays start
''' at 0.
''' </summary>
Public Class ProjectFileStatistics

    ''' <summary>
    ''' Total has its own instance, as in ProjectDetailedStatistics. The setter accepts Nothing.
    ''' </summary>
    Private m_Total As ProjectMatchTypeStatistics = New ProjectMatchTypeStatistics
    Public Property Total() As ProjectMatchTypeStatistics
        Get
            Return Me.m_Total
        End Get
        Set(ByVal Value As ProjectMatchTypeStatistics)
            Me.m_Total = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range check or clamping.
    ''' </summary>
    Private m_Progress As Int32
    Public Property Progress() As Integer
        Get
            Return Me.m_Progress
        End Get
        Set(ByVal Value As Integer)
            Me.m_Progress = Value
        End Set
    End Property

    ''' <summary>
    ''' A Single, so fractional days such as 2.5 can be stored. Negative values are not rejected.
    ''' </summary>
    Private m_RemainingDays As Single
    Public Property RemainingDays() As Single
        Get
            Return Me.m_RemainingDays
        End Get
        Set(ByVal Value As Single)
            Me.m_RemainingDays = Value
        End Set
    End Property

End Class

''' <summary>
''' Project change package. Each section (project, languages, files, sentences, translations) has
''' its own action value.
''' </summary>
<Serializable(), ComVisible(True), Guid("8836956E-AA49-4B73-BA81-90D320B2E546"), XmlRoot(ElementName:="ProjectInfo", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False), ProgId("Dranoto_TMServer_Base.ProjectInfo"), ClassInterface(ClassInterfaceType.None)> Public Class ProjectInfo
    Implements Design.IProjectInfo

#Region "Constructors"
    ''' <summary>
    ''' Every section array starts as Nothing and every action starts at the zero value of
    ''' ProjectInfoActions, so a new instance carries no data for any section.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    ''' <summary>
    ''' Nothing until assigned. The setter stores the reference, so later changes to that Project
    ''' object show through here.
    ''' </summary>
    Protected m_Project As Project
    Public Property Project() As Project Implements Design.IProjectInfo.Project
        Get
            Return Me.m_Project
        End Get
        Set(ByVal Value As Project)
            Me.m_Project = Value
        End Set
    End Property

    Protected m_ProjectAction As ProjectInfoActions
    Public Property ProjectAction() As ProjectInfoActions Implements Design.IProjectInfo.ProjectAction
        Get
            Return Me.m_ProjectAction
        End Get
        Set(ByVal Value As ProjectInfoActions)
            Me.m_ProjectAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Languages, XmlSerializationLanguages and SetLanguages all read and write this one field.
    ''' Whichever of them was assigned last decides the content.
    ''' </summary>
    Protected m_Languages() As Design.ILanguage
    ''' <summary>
    ''' XmlSerializer cannot handle interface-typed arrays. This property is skipped, and its data
    ''' goes through XmlSerializationLanguages instead.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Languages() As Design.ILanguage() Implements Design.IProjectInfo.Languages
        Get
            ' Returns the stored array itself, so callers that change its slots change this
            ' object's data.
            Return m_Languages
        End Get
        Set(ByVal Value As Design.ILanguage())
            Me.m_Languages = Value
        End Set
    End Property

    ''' <summary>
    ''' Concrete-typed view used for XML. Every element must be a Language or Nothing, or DirectCast
    ''' throws InvalidCastException.
    ''' </summary>
    Public Property XmlSerializationLanguages() As Language()
        Get
            If Me.m_Languages Is Nothing Then Return Nothing
            ' Each read builds a new array. An empty source gives Dim RetVal(-1), which is an
            ' empty array, so the loop does not run.
            Dim RetVal(Me.m_Languages.Length - 1) As Language
            ' With three languages, RetVal is declared with upper bound 2, which gives three
            ' slots, and the loop fills indices 0 through 2.
            For I As Integer = 0 To Me.m_Languages.Length - 1
                ' A Nothing slot copies through as Nothing. Any other ILanguage implementation
                ' makes the whole read fail.
                RetVal(I) = DirectCast(m_Languages(I), Language)
            Next
            ' Each slot holds the same Language reference, so editing a returned Language changes
            ' the stored one. Replacing a slot in the returned array does not affect m_Languages.
            Return RetVal
        End Get
        Set(ByVal Value As Language())
            ' Stores the Language array itself, through array covariance. Storing anything other
            ' than a Language into it later through Languages raises ArrayTypeMismatchException.
            Me.m_Languages = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the caller's array reference, not a copy. In marshals it one way for COM callers.
    ''' </summary>
    Public Sub SetLanguages(<[In]()> ByRef theLanguages() As Design.ILanguage) Implements Design.IProjectInfo.SetLanguages
        ' In marks the parameter as input-only for marshaling. The ByRef reference is only read
        ' and never reassigned.
        Me.m_Languages = theLanguages
    End Sub

    Protected m_LanguagesAction As ProjectInfoActions
    Public Property LanguagesAction() As ProjectInfoActions Implements Design.IProjectInfo.LanguagesAction
        Get
            Return Me.m_LanguagesAction
        End Get
        Set(ByVal Value As ProjectInfoActions)
            ' Nothing ties this action to the Languages array, so an action can be set with no
            ' array present, and an array can be present with the default action.
            Me.m_LanguagesAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by Files, XmlSerializationFiles and SetFiles in the same way as m_Languages.
    ''' </summary>
    Protected m_Files() As Design.IFile

    <XmlIgnore()> _
    Public Property Files() As Design.IFile() Implements Design.IProjectInfo.Files
        Get
            ' Returns the stored reference, not a copy.
            Return Me.m_Files
        End Get
        Set(ByVal Value As Design.IFile())
            Me.m_Files = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as XmlSerializationLanguages. Every element must be a File or Nothing.
    ''' </summary>
    Public Property XmlSerializationFiles() As File()
        Get
            If Me.m_Files Is Nothing Then Return Nothing
            ' With an empty Files array this declares an upper bound of -1, giving an empty File
            ' array, not Nothing.
            Dim RetVal(Me.m_Files.Length - 1) As File
            For I As Integer = 0 To Me.m_Files.Length - 1
                RetVal(I) = DirectCast(m_Files(I), File)
            Next
            Return RetVal
        End Get
        Set(ByVal Value As File())
            ' After this assignment the field's runtime type is File(), and the Files getter
            ' returns that same array typed as IFile().
            Me.m_Files = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the caller's array reference, not a copy.
    ''' </summary>
    Public Sub SetFiles(<[In]()> ByRef theFiles() As Design.IFile) Implements Design.IProjectInfo.SetFiles
        ' A later XmlSerializationFiles assignment replaces this reference, and the same holds the
        ' other way round.
        Me.m_Files = theFiles
    End Sub

    Protected m_FilesAction As ProjectInfoActions
    Public Property FilesAction() As ProjectInfoActions Implements Design.IProjectInfo.FilesAction
        Get
            Return Me.m_FilesAction
        End Get
        Set(ByVal Value As ProjectInfoActions)
            Me.m_FilesAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by Sentences, XmlSerializationSentences and SetSentences.
    ''' </summary>
    Protected m_Sentences() As Design.IProjectSentence
    <XmlIgnore()> _
    Public Property Sentences() As Design.IProjectSentence() Implements Design.IProjectInfo.Sentences
        Get
            Return Me.m_Sentences
        End Get
        Set(ByVal Value As Design.IProjectSentence())
            Me.m_Sentences = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern. Every element must be a ProjectSentence or Nothing.
    ''' </summary>
    Public Property XmlSerializationSentences() As ProjectSentence()
        Get
            ' An empty Sentences array yields an empty ProjectSentence array, while a Nothing
            ' field stays Nothing.
            If m_Sentences Is Nothing Then Return Nothing
            Dim RetVal(Me.m_Sentences.Length - 1) As ProjectSentence
            For I As Integer = 0 To Me.m_Sentences.Length - 1
                RetVal(I) = DirectCast(m_Sentences(I), ProjectSentence)
            Next
            Return RetVal
        End Get
        Set(ByVal Value As ProjectSentence())
            ' Stores the caller's array directly, with no copy.
            Me.m_Sentences = Value
        End Set
    End Property

    Public Sub SetSentences(<[In]()> ByRef theSentences() As Design.IProjectSentence) Implements Design.IProjectInfo.SetSentences
        ' Keeps the caller's array reference, not a copy.
        Me.m_Sentences = theSentences
    End Sub


    Protected m_SentencesAction As ProjectInfoActions
    Public Property SentencesAction() As ProjectInfoActions Implements Design.IProjectInfo.SentencesAction
        Get
            Return Me.m_SentencesAction
        End Get
        Set(ByVal Value As ProjectInfoActions)
            ' Independent of whether Sentences holds any data.
            Me.m_SentencesAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by Translations, XmlSerializationTranslations and SetTranslations, following the same
    ''' pattern as the other sections.
    ''' </summary>
    Protected m_Translations() As Design.IProjectSentenceTranslation
    <XmlIgnore()> _
    Public Property Translations() As Design.IProjectSentenceTranslation() Implements Design.IProjectInfo.Translations
        Get
            Return Me.m_Translations
        End Get
        Set(ByVal Value As Design.IProjectSentenceTranslation())
            Me.m_Translations = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern. Every element must be a ProjectSentenceTranslation or Nothing.
    ''' </summary>
    Public Property XmlSerializationTranslations() As ProjectSentenceTranslation()
        Get
            If m_Translations Is Nothing Then Return Nothing
            Dim RetVal(Me.m_Translations.Length - 1) As ProjectSentenceTranslation
            For I As Integer = 0 To Me.m_Translations.Length - 1
                ' A Nothing slot copies through as Nothing. Any other implementation type throws
                ' InvalidCastException and ends the read.
                RetVal(I) = DirectCast(m_Translations(I), ProjectSentenceTranslation)
            Next
            Return RetVal
        End Get
        Set(ByVal Value As ProjectSentenceTranslation())
            Me.m_Translations = Value
        End Set
    End Property

    Public Sub SetTranslations(<[In]()> ByRef theTranslations() As Design.IProjectSentenceTranslation) Implements Design.IProjectInfo.SetTranslations
        ' Keeps the caller's array reference, so later changes the caller makes to its slots show
        ' through Translations.
        Me.m_Translations = theTranslations
    End Sub

    Protected m_TranslationsAction As ProjectInfoActions
    Public Property TranslationsAction() As ProjectInfoActions Implements Design.IProjectInfo.TranslationsAction
        Get
            Return Me.m_TranslationsAction
        End Get
        Set(ByVal Value As ProjectInfoActions)
            ' The last section action. Like the other four, it is stored as given and not checked
            ' against the array it belongs to.
            Me.m_TranslationsAction = Value
        End Set
    End Property
End Class
End Namespace
