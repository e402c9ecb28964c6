Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design
    ''' <summary>
    ''' An interface for webservice functions - this interfce for documentation purposes and NOT USED 
    ''' to inherit from - so this specification need NOT be kept syncronised with the interface in the 
    ''' actual webservice (namely: TME_WS.asmx.vb)
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IService
		''' <summary>
		''' Most operations take one request object and return one result object, so a new field
		''' goes on those types rather than into the signature.
		''' </summary>
		Function AddTranslationPair(ByVal TranslationPair As TranslationPair) As MemoryResult
		Function AddTranslationPairs(ByVal Pairs As ProjectTranslationPairs) As AddPairsResult
		Function IsAlive() As Boolean
		Function Scan(ByVal ScanInfo As ScanInfo) As ScanResult
		Function Lookup(ByVal LookupInfo As LookupInfo) As LookupResult
		Function GetScoringValues() As ScoringValues
		Function DeleteSentence(ByVal Sentence As SentenceInfo) As MemoryResult
		Function UpdateSentence(ByVal Sentence As SentenceInfo) As MemoryResult
		Function AddTerminology(ByVal Pair As TerminologyPair) As TerminologyResult
		Function DeleteRelation(ByVal Relation As RelationInfo) As TerminologyResult
		Function UpdateLemma(ByVal Lemma As LemmaInfo) As TerminologyResult
		''' <summary>
		''' Both calls that take ForceUpdate have that flag as their only input.
		''' </summary>
		Function GetAvailableLanguages(ByVal ForceUpdate As Boolean) As Language()
		Function GetTerminologyAttributeTypes(ByVal ForceUpdate As Boolean) As TerminologyAttributeTypeDictionary
        ''' <summary>
        ''' The batch calls take their own info types, not arrays of ScanInfo or LookupInfo.
        ''' </summary>
        Function BatchScan(ByVal BatchScanInfo As BatchScanInfo) As BatchScanResult
        Function BatchLookup(ByVal BatchLookupInfo As BatchLookupInfo) As BatchLookupResult
		Function RequestFloatingLicense(ByVal FloatingLicenseInfo As FloatingLicenseInfo) As FloatingLicenseResult
		Function UpdateProject(ByVal ProjectInfo As ProjectInfo) As ProjectResult
		Function AutoSearch(ByVal AutoSearchInfo As AutoSearchInfo) As AutoSearchResult
        Function UpdateProjectPackage(ByVal ProjectPackageInfo As ProjectPackageInfo) As ProjectPackageResult
    End Interface

End Namespace
