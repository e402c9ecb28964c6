' Carries the inputs and outputs of terminology lookups and memory operations as COM-visible types
' that can be serialized to XML or in binary form, each keeping its state in public properties
' over protected fields. LookupInfo holds search settings and derives primary and sub-language
' parts from its language IDs on demand, discarding them whenever an ID changes. A LookupResult
' holds an array of LookupMatch objects, each a score plus a TerminologyPair. Matches sort
' ascending by score through CompareTo or descending through MatchReverseComparer. Match equality
' rests on the pair alone, results compare their arrays as unordered collections, and
' MemoryResultDictionary keys MemoryResult outcomes by string.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Globalization


Namespace Base
<Serializable(), ComVisible(True), Guid("0E10280D-80E2-4555-BB4D-5587E67DEAAB"), XmlRoot(ElementName:="LookupInfo", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False), ProgId("Dranoto_TMServer_Base.LookupInfo"), ClassInterface(ClassInterfaceType.None)> Public Class LookupInfo
    Implements Design.ILookupInfo, Design.IInfo

#Region "Constructors"
    'Constructors
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the eleven lookup settings from any ILookupInfo implementation, and a Nothing
    ''' argument throws ArgumentNullException. The cached language parts are not copied: SrcLangID
    ''' and TgtLangID are assigned through their properties, whose setters reset the caches to
    ''' Neutral, so the parts are derived again from the copied IDs on first read.
    ''' </summary>
    Public Sub New(ByVal baseLookupInfo As Design.ILookupInfo)
        If baseLookupInfo Is Nothing Then Throw New ArgumentNullException("baseLookupInfo")

        Me.AllowFuzzyTerms = baseLookupInfo.AllowFuzzyTerms
        Me.Client = baseLookupInfo.Client
        Me.ExactOnly = baseLookupInfo.ExactOnly
        Me.IncludeFileAndProjectNames = baseLookupInfo.IncludeFileAndProjectNames
        Me.Lemma = baseLookupInfo.Lemma
        Me.MatchSortOption = baseLookupInfo.MatchSortOption
        Me.MinScore = baseLookupInfo.MinScore
        Me.SrcLangID = baseLookupInfo.SrcLangID
        Me.Subject = baseLookupInfo.Subject
        Me.TgtLangID = baseLookupInfo.TgtLangID
        Me.UseWildcards = baseLookupInfo.UseWildcards
    End Sub
#End Region


    ''' <summary>
    ''' Cache for SrcPrimaryLangID. Neutral doubles as the not-yet-computed marker, so a language
    ''' whose primary part really is Neutral is looked up again on every read.
    ''' </summary>
    Protected m_SrcPrimaryLangID As PrimaryLangID = PrimaryLangID.Neutral
    Public ReadOnly Property SrcPrimaryLangID() As PrimaryLangID
        Get
            ' Derived lazily from SrcLangID. The SrcLangID setter clears this cache, so a value
            ' left over from an earlier ID is never returned.
            If Me.m_SrcPrimaryLangID = PrimaryLangID.Neutral Then Me.m_SrcPrimaryLangID = Language.GetPrimaryLangID(Me.SrcLangID)
            Return Me.m_SrcPrimaryLangID
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern for the source sub-language part, with Neutral as the empty marker and the
    ''' SrcLangID setter clearing it.
    ''' </summary>
    Protected m_SrcSubLangID As SubLangID = SubLangID.Neutral
    Public ReadOnly Property SrcSubLangID() As SubLangID
        Get
            If Me.m_SrcSubLangID = SubLangID.Neutral Then Me.m_SrcSubLangID = Language.GetSubLangID(Me.SrcLangID)
            Return Me.m_SrcSubLangID
        End Get
    End Property

    ''' <summary>
    ''' Target counterparts of the two source caches, derived from TgtLangID and cleared by its
    ''' setter.
    ''' </summary>
    Protected m_TgtPrimaryLangID As PrimaryLangID = PrimaryLangID.Neutral
    Public ReadOnly Property TgtPrimaryLangID() As PrimaryLangID
        Get
            If Me.m_TgtPrimaryLangID = PrimaryLangID.Neutral Then Me.m_TgtPrimaryLangID = Language.GetPrimaryLangID(Me.TgtLangID)
            Return Me.m_TgtPrimaryLangID
        End Get
    End Property

    Protected m_TgtSubLangID As SubLangID = SubLangID.Neutral
    Public ReadOnly Property TgtSubLangID() As SubLangID
        Get
            If Me.m_TgtSubLangID = SubLangID.Neutral Then Me.m_TgtSubLangID = Language.GetSubLangID(Me.TgtLangID)
            Return Me.m_TgtSubLangID
        End Get
    End Property

    Protected m_AllowFuzzyTerms As Boolean
    Public Property AllowFuzzyTerms() As Boolean Implements Design.ILookupInfo.AllowFuzzyTerms
        Get
            Return Me.m_AllowFuzzyTerms
        End Get
        Set(ByVal Value As Boolean)
            Me.m_AllowFuzzyTerms = Value
        End Set
    End Property

    Protected m_Client As String = ""
    Public Property Client() As String Implements Design.ILookupInfo.Client
        Get
            Return Me.m_Client
        End Get
        Set(ByVal Value As String)
            Me.m_Client = Value
        End Set
    End Property

    Protected m_ExactOnly As Boolean
    Public Property ExactOnly() As Boolean Implements Design.ILookupInfo.ExactOnly
        Get
            Return Me.m_ExactOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ExactOnly = Value
        End Set
    End Property

    Protected m_IncludeFileAndProjectNames As Boolean
    Public Property IncludeFileAndProjectNames() As Boolean Implements Design.ILookupInfo.IncludeFileAndProjectNames
        Get
            Return Me.m_IncludeFileAndProjectNames
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IncludeFileAndProjectNames = Value
        End Set
    End Property

    Protected m_Lemma As String = ""
    Public Property Lemma() As String Implements Design.ILookupInfo.Lemma
        Get
            Return Me.m_Lemma
        End Get
        Set(ByVal Value As String)
            Me.m_Lemma = Value
        End Set
    End Property

    Protected m_MatchSortOption As MatchSortOption
    Public Property MatchSortOption() As MatchSortOption Implements Design.ILookupInfo.MatchSortOption
        Get
            Return Me.m_MatchSortOption
        End Get
        Set(ByVal Value As MatchSortOption)
            Me.m_MatchSortOption = Value
        End Set
    End Property

    ''' <summary>
    ''' Int16, so the threshold is limited to -32768 through 32767, and no range check is made here.
    ''' </summary>
    Protected m_MinScore As Int16
    Public Property MinScore() As Int16 Implements Design.ILookupInfo.MinScore
        Get
            Return Me.m_MinScore
        End Get
        Set(ByVal Value As Int16)
            Me.m_MinScore = Value
        End Set
    End Property

    Protected m_SrcLangID As Int32
    Public Property SrcLangID() As Integer Implements Design.ILookupInfo.SrcLangID
        Get
            Return Me.m_SrcLangID
        End Get
        Set(ByVal Value As Integer)
            Me.m_SrcLangID = Value
            ' Resets both cached parts so SrcPrimaryLangID and SrcSubLangID recompute from the new
            ' ID. Without these lines the previous language's parts would keep being returned.
            Me.m_SrcPrimaryLangID = PrimaryLangID.Neutral
            Me.m_SrcSubLangID = SubLangID.Neutral
        End Set
    End Property

    Protected m_Subject As String = ""
    Public Property Subject() As String Implements Design.ILookupInfo.Subject
        Get
            Return Me.m_Subject
        End Get
        Set(ByVal Value As String)
            Me.m_Subject = Value
        End Set
    End Property

    Protected m_TgtLangID As Integer
    Public Property TgtLangID() As Integer Implements Design.ILookupInfo.TgtLangID
        Get
            Return Me.m_TgtLangID
        End Get
        Set(ByVal Value As Integer)
            Me.m_TgtLangID = Value

            ' Same invalidation for the target side, keeping TgtPrimaryLangID and TgtSubLangID in
            ' step with TgtLangID.
            Me.m_TgtPrimaryLangID = PrimaryLangID.Neutral
            Me.m_TgtSubLangID = SubLangID.Neutral
        End Set
    End Property

    Protected m_UseWildcards As Boolean
    Public Property UseWildcards() As Boolean Implements Design.ILookupInfo.UseWildcards
        Get
            Return Me.m_UseWildcards
        End Get
        Set(ByVal Value As Boolean)
            Me.m_UseWildcards = Value
        End Set
    End Property
End Class


<Serializable(), ComVisible(True), Guid("2D2A3936-BCE8-45e3-A39A-594B05B8ED26"), XmlRoot(ElementName:="LookupMatch", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=True), ProgId("Dranoto_TMServer_Base.LookupMatch"), ClassInterface(ClassInterfaceType.None)> Public Class LookupMatch
    Implements Design.ILookupMatch, System.IComparable

    Protected m_Score As Double
    Public Property Score() As Double Implements Design.ILookupMatch.Score
        Get
            Return Me.m_Score
        End Get
        Set(ByVal Value As Double)
            Me.m_Score = Value
        End Set
    End Property

    Protected m_Pair As TerminologyPair
    Public Property Pair() As TerminologyPair Implements Design.ILookupMatch.Pair
        Get
            Return Me.m_Pair
        End Get
        Set(ByVal Value As TerminologyPair)
            Me.m_Pair = Value
        End Set
    End Property

    ''' <summary>
    ''' Orders by Score ascending, so Array.Sort puts the lowest score first, and
    ''' MatchReverseComparer gives the opposite order. Any instance is greater than Nothing, and an
    ''' argument that is not a LookupMatch throws ArgumentException. Ordering looks only at Score
    ''' while Equals looks only at Pair, so the two are independent.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj Is Nothing Then : Return 1
        ElseIf TypeOf obj Is LookupMatch Then
            Dim o As LookupMatch = CType(obj, LookupMatch)
            Return Me.Score.CompareTo(o.Score)
        Else : Throw New ArgumentException(My.Resources.Exceptions.NotALookupMatchInstance)
        End If
    End Function

    ''' <summary>
    ''' Hashes Pair alone, in line with Equals, and a match with no pair hashes to 0. XOR with the
    ''' starting 0 leaves the pair's hash unchanged.
    ''' </summary>
    Public Overrides Function GetHashcode() As Integer
        GetHashcode = 0
        If Me.Pair Is Nothing = False Then GetHashcode = GetHashcode Xor Me.Pair.GetHashCode
        Return GetHashcode
    End Function

    ''' <summary>
    ''' Equality is decided by Pair alone, and the exact type must be LookupMatch; subclasses
    ''' never compare equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse obj.GetType IsNot GetType(LookupMatch) Then Return False
        Dim Other As LookupMatch = CType(obj, LookupMatch)
        Return Object.Equals(Other.Pair, Me.Pair)
    End Function

    ''' <summary>
    ''' Three lines: the score in invariant culture, the pair text (empty when Pair is Nothing) and
    ''' the hash code.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Score: " & Me.Score.ToString(CultureInfo.InvariantCulture) & Environment.NewLine & _
        If(Me.Pair Is Nothing, "", Me.Pair.ToString) & Environment.NewLine & _
        "LookupMatch.HashCode: " & Me.GetHashcode.ToString(CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>
''' Lookup outcome that adds an array of matches to the state inherited from EngineResult.
''' </summary>
<Serializable(), ComVisible(True), Guid("311DDF71-7E36-42fd-BBD9-592FCA807437"), XmlRoot(ElementName:="LookupResult", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False), ProgId("Dranoto_TMServer_Base.LookupResult"), ClassInterface(ClassInterfaceType.None)> Public Class LookupResult
    Inherits EngineResult
    Implements Design.ILookupResult

#Region "Constructors"
    'Constructors
    Public Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' Overrides only to bind the inherited ProxyId to ILookupResult.ProxyId. Reads and writes go
    ''' straight to EngineResult.
    ''' </summary>
    Public Overrides Property ProxyId() As String Implements Design.ILookupResult.ProxyId
        Get
            Return MyBase.ProxyId
        End Get
        Set(ByVal Value As String)
            MyBase.ProxyId = Value
        End Set
    End Property

    ''' <summary>
    ''' XOR of the hashes of the non-null matches, which does not depend on their order and so
    ''' agrees with the order-insensitive Equals. Two equal matches cancel: {A, A, B} hashes the
    ''' same as {B}, which is allowed because unequal objects may share a hash. An empty or Nothing
    ''' array yields 0.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
        GetHashCode = 0
        If Me.m_Matches Is Nothing OrElse Me.m_Matches.Length <= 0 Then Exit Function
        For I As Integer = Me.m_Matches.GetLowerBound(0) To Me.m_Matches.GetUpperBound(0)
            If m_Matches(I) Is Nothing Then Continue For
            GetHashCode = GetHashCode Xor Me.m_Matches(I).GetHashCode()
        Next
    End Function

    ''' <summary>
    ''' Both arrays must be non-null and hold the same matches, in any order. Two results that both
    ''' hold Nothing never compare equal.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse obj.GetType IsNot GetType(LookupResult) Then Return False
        Dim Other As LookupResult = DirectCast(obj, LookupResult)
        ' Count is compared first, so arrays of different lengths fail before any search.
        If Other.Count <> Me.Count OrElse _
        Other.Matches Is Nothing OrElse Me.Matches Is Nothing Then Return False

        ' Works on a copy of the other array so each found match can be removed, which makes this
        ' a multiset comparison. With Me = {A, A} and Other = {A, B}, the first A removes Other's
        ' A, the second A is then not found, and the result is False. IndexOf uses
        ' LookupMatch.Equals, so pairs are compared and scores are not.
        Dim Rest As New ArrayList(Other.Matches)
        For Each Match As LookupMatch In Me.Matches
            If Rest.IndexOf(Match) < 0 Then Return False
            Rest.Remove(Match)
        Next
        Return True
    End Function

''' <summary>
''' Derived from Matches, so it is left out of the XML. A Nothing array counts as 0.
''' </summary>
<XmlIgnore()> _
    Public ReadOnly Property Count() As Integer Implements Design.ILookupResult.Count
        Get
            If Me.Matches Is Nothing Then Return 0
            Return Me.Matches.Length
        End Get
    End Property

    ''' <summary>
    ''' Starts as an empty array so Count and enumeration work before any assignment. The setter
    ''' still accepts Nothing.
    ''' </summary>
    Protected m_Matches() As LookupMatch = New LookupMatch() {}
    <XmlElement(ElementName:="Matches", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=True)> Public Property Matches() As LookupMatch() Implements Design.ILookupResult.Matches
        Get
            Return Me.m_Matches
        End Get
        Set(ByVal Value As LookupMatch())
            Me.m_Matches = Value
        End Set
    End Property

End Class

''' <summary>
''' Sorts IMatch instances in descending order, for example through Array.Sort(matches, New
''' MatchReverseComparer()).
''' </summary>
Public Class MatchReverseComparer
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Nothing is still ordered before any instance, so nulls stay at the front rather than
        ' being reversed along with the rest.
        If x Is Nothing AndAlso y Is Nothing Then : Return 0
        ElseIf x Is Nothing Then : Return -1
        ElseIf y Is Nothing Then : Return 1
        ElseIf TypeOf x Is Design.IMatch AndAlso TypeOf y Is Design.IMatch Then
            Dim p1 As Design.IMatch = CType(x, Design.IMatch)
            Dim p2 As Design.IMatch = CType(y, Design.IMatch)
            ' Negates the instances' own comparison: if p1.CompareTo(p2) returns 1, this returns
            ' -1 and p1 sorts before p2. Arguments that are not both IMatch throw
            ' ArgumentException.
            Return p1.CompareTo(p2) * -1
        Else : Throw New ArgumentException(My.Resources.Exceptions.NotMatchInstances)
        End If
    End Function
End Class

<Serializable(), ComVisible(True), Guid("2CCD74E8-F2B6-4a6c-89B0-1A22BA970188"), XmlRoot(ElementName:="memoryResult", Namespace:="http://www.dranoto.com/schema/TMServer"), ProgId("Dranoto_TMServer_Base.MemoryResult"), ClassInterface(ClassInterfaceType.None)> Public Class MemoryResult
    Inherits EngineResult
    Implements Design.IMemoryResult

#Region "Constructors"
    'Constructors
    Public Sub New()
        MyBase.New()
        ' Both constructors start from the same defaults: TranslationID at Int32.MinValue, outcome
        ' NoChanges, and an empty error text rather than Nothing.
        Me.m_TranslationID = Int32.MinValue
        Me.m_OperationResult = MemoryOperationResults.NoChanges
        Me.m_ErrorDescription = ""
    End Sub
    Public Sub New(ByVal OpResult As MemoryOperationResults)
        MyBase.New()
        Me.m_TranslationID = Int32.MinValue
        Me.m_OperationResult = MemoryOperationResults.NoChanges
        Me.m_ErrorDescription = ""
        ' The requested outcome replaces the NoChanges default only after the other fields have
        ' been set.
        Me.OperationResult = OpResult
    End Sub
#End Region


    Protected m_TranslationID As Int32
    Public Property TranslationID() As Integer Implements Design.IMemoryResult.TranslationID
        Get
            Return Me.m_TranslationID
        End Get
        Set(ByVal Value As Integer)
            Me.m_TranslationID = Value
        End Set
    End Property

    Protected m_OperationResult As MemoryOperationResults
    Public Property OperationResult() As MemoryOperationResults Implements Design.IMemoryResult.OperationResult
        Get
            Return Me.m_OperationResult
        End Get
        Set(ByVal Value As MemoryOperationResults)
            Me.m_OperationResult = Value
        End Set
    End Property

    Public Function IsSuccess() As Boolean Implements Design.IMemoryResult.IsSuccess
        Dim SuccessFlag As Boolean = True
        ' Keeps only the failure and permission-denied bits of the combined outcome flags, so any
        ' other bits have no effect on the answer.
        Dim result As MemoryOperationResults = Me.OperationResult And (MemoryOperationResults.SrcAddPermissionDenied Or MemoryOperationResults.TgtAddPermissionDenied Or _
        MemoryOperationResults.SrcUpdatePermissionDenied Or MemoryOperationResults.TgtUpdatePermissionDenied Or _
        MemoryOperationResults.TranslationAddPermissionDenied Or MemoryOperationResults.TranslationUpdatePermissionDenied Or _
        MemoryOperationResults.Failure Or _
        MemoryOperationResults.UpdatePermissionDenied Or _
        MemoryOperationResults.DeletePermissionDenied)
        ' Any surviving bit makes the masked value differ from NoChanges. For example, Failure
        ' combined with a bit outside the mask masks down to Failure, and the method reports
        ' False.
        If result <> MemoryOperationResults.NoChanges Then
            SuccessFlag = False
        End If

        Return SuccessFlag
    End Function

    Protected m_ErrorDescription As String
    Public Property ErrorDescription() As String Implements Design.IMemoryResult.ErrorDescription
        Get
            Return Me.m_ErrorDescription
        End Get
        Set(ByVal Value As String)
            Me.m_ErrorDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Outcome name, translation ID in invariant culture and error text, each on its own line.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.OperationResult.ToString & Environment.NewLine & _
            Me.TranslationID.ToString(CultureInfo.InvariantCulture) & Environment.NewLine & _
            Me.ErrorDescription
    End Function

    ''' <summary>
    ''' Outcome, translation ID, error text and ProxyId must match. Only the exact type MemoryResult
    ''' qualifies.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse obj.GetType IsNot GetType(MemoryResult) Then Return False

        Dim other As MemoryResult = CType(obj, MemoryResult)

        ' Shared String.Equals treats two Nothing strings as equal but treats Nothing and an empty
        ' string as different. ProxyId comes from EngineResult.
        Return other.OperationResult = Me.OperationResult AndAlso other.TranslationID = Me.TranslationID AndAlso _
            String.Equals(other.ErrorDescription, Me.ErrorDescription) AndAlso String.Equals(other.ProxyId, Me.ProxyId)
    End Function

    ''' <summary>
    ''' XORs the hashes of the same four fields that Equals compares, skipping strings that are
    ''' Nothing, so results that compare equal always hash alike.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim RetVal As Int32 = Me.OperationResult.GetHashCode Xor Me.TranslationID.GetHashCode
        If Me.ErrorDescription Is Nothing = False Then RetVal = RetVal Xor Me.ErrorDescription.GetHashCode
        If Me.ProxyId Is Nothing = False Then RetVal = RetVal Xor Me.ProxyId.GetHashCode
        Return RetVal
    End Function

End Class

''' <summary>
''' String-keyed collection of MemoryResult objects, stored in the Hashtable that DictionaryBase
''' provides.
''' </summary>
<Serializable(), ComVisible(True), Guid("F28DA4E8-02F8-42cf-88BC-9844D535C942"), XmlRoot(ElementName:="memoryResults", IsNullable:=True, Namespace:="http://www.dranoto.com/schema/TMServer"), ProgId("Dranoto_TMServer_Base.MemoryResultDictionary"), ClassInterface(ClassInterfaceType.None)> Public Class MemoryResultDictionary
    Inherits System.Collections.DictionaryBase
    Implements Design.IMemoryResultDictionary

    ''' <summary>
    ''' Shadows the base enumerator so callers going through IMemoryResultDictionary get
    ''' MemoryResult values rather than DictionaryEntry pairs. A reference typed as DictionaryBase
    ''' or IEnumerable still yields DictionaryEntry items.
    ''' </summary>
    Public Shadows Function GetEnumerator() As IEnumerator Implements Design.IMemoryResultDictionary.GetEnumerator
        Return Me.Dictionary.Values.GetEnumerator
    End Function
    <ComVisible(False)> _
    Public Sub Add(ByVal key As String, ByVal value As MemoryResult)
        ' Hidden from COM. The underlying Hashtable throws ArgumentException for a key already
        ' present and ArgumentNullException for a Nothing key.
        Me.Dictionary.Add(key, value)
    End Sub
    Public ReadOnly Property Item(ByVal Key As String) As MemoryResult
        Get
            ' A missing key returns Nothing instead of throwing, as the Hashtable indexer does.
            ' Lookups are case-sensitive.
            Return CType(Me.Dictionary.Item(Key), MemoryResult)
        End Get
    End Property
    Public Function Exists(ByVal Key As String) As Boolean Implements Design.IMemoryResultDictionary.Exists
        Return Me.Dictionary.Contains(Key)
    End Function
    <ComVisible(False)> _
    Public Overloads Sub CopyTo(ByVal array() As MemoryResult, ByVal index As Integer)
        ' Copies values only, starting at index and in Hashtable order rather than insertion
        ' order. The array must have room for Count elements from that position.
        Me.Dictionary.Values.CopyTo(array, index)
    End Sub
End Class
End Namespace
