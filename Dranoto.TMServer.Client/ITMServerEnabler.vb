Imports Dranoto.TMServer.Design
Imports Dranoto.TMServer.Base
Imports System.Runtime.InteropServices

''' <summary>
''' Interface implemented by the client-side COM Library
''' that enables access to the TMServer Web Service.
''' </summary>
<InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
<ComVisible(True)> _
<Guid("B618CA43-234E-4641-9E16-CA1DD7B2F4F1")> _
Public Interface ITMServerEnabler

    ''' <summary>
    ''' Creates a proxy to access a certain service.
    ''' </summary>
    <DispId(1)> _
    Function CreateProxy(ByVal NewConfiguration As ProxyConfiguration) As String

    ''' <summary>
    ''' Configures a proxy using a new configuration.
    ''' </summary>
    <DispId(2)> _
    Sub ConfigureProxy(ByVal ProxyId As String, ByVal NewConfiguration As ProxyConfiguration)

    ''' <summary>
    ''' Disposes and removes from memory a certain proxy.
    ''' </summary>
    <DispId(3)> _
    Sub RemoveProxy(ByVal ProxyId As String)

    ''' <summary>
    ''' Returns whether the client-side component is alive.
    ''' </summary>
    <DispId(4)> _
    Function IsAlive() As Boolean

    ''' <summary>
    ''' Starts a segmentation operation.
    ''' </summary>
    <DispId(5)> _
    Function BeginScan(ByVal ScanInfo As ScanInfo) As Integer

    ''' <summary>
    ''' Performs a synchronous sentence segmentation.
    ''' </summary>
    <DispId(6)> _
    Function Scan(ByVal ProxyId As String, ByVal ScanInfo As ScanInfo) As ScanResult

    ''' <summary>
    ''' Releases all allocated resources.
    ''' </summary>
    <DispId(7)> _
    Sub Dispose()

    ''' <summary>
    ''' Returns whether a proxy remains alive.
    ''' </summary>
    <DispId(8)> _
    Function IsProxyAlive(ByVal ProxyId As String) As Boolean

    ''' <summary>
    ''' Performs a synchronous lookup operation.
    ''' </summary>
    <DispId(9)> _
    Function Lookup(ByVal ProxyId As String, ByVal LookupInfo As LookupInfo) As LookupResult

    ''' <summary>
    ''' Returns the service scoring values.
    ''' </summary>
    <DispId(10)> _
    Function GetScoringValues(ByVal ProxyId As String) As ScoringValues

    ''' <summary>
    ''' Starts a lookup operation.
    ''' </summary>
    <DispId(11)> _
    Function BeginLookup(ByVal LookupInfo As LookupInfo) As Integer

    ''' <summary>
    ''' Adds a translation pair to the server synchronously.
    ''' </summary>
    <DispId(13)> _
    Function AddTranslationPair(ByVal ProxyId As String, ByVal TranslationPair As TranslationPair) As MemoryResult

    ''' <summary>
    ''' Begins to add a translation pair to the server asynchronously,
    ''' using events to notify operation completion.
    ''' </summary>
    <DispId(14)> _
    Function BeginAddTranslationPair(ByVal TranslationPair As TranslationPair) As Integer

    ''' <summary>
    ''' Adds a list of translation pairs to the server asynchronously,
    ''' using events to notify operation completion.
    ''' </summary>
    <DispId(15)> _
    Function BeginAddTranslationPairs(ByVal Pairs As ProjectTranslationPairs) As Integer

    ''' <summary>
    ''' Adds a list of translation pairs to the server synchronously.
    ''' </summary>
    <DispId(16)> _
    Function AddTranslationPairs(ByVal ProxyId As String, ByVal Pairs As ProjectTranslationPairs) As AddPairsResult

    ''' <summary>
    ''' Deletes a sentence from the server synchronously.
    ''' </summary>
    <DispId(17)> _
    Function DeleteSentence(ByVal ProxyId As String, ByVal Sentence As SentenceInfo) As MemoryResult

    ''' <summary>
    ''' Updates a sentence from the server synchronously.
    ''' </summary>
    <DispId(18)> _
    Function UpdateSentence(ByVal ProxyId As String, ByVal Sentence As SentenceInfo) As MemoryResult

    ''' <summary>
    ''' Begins to delete a sentence from the server asynchronously.
    ''' </summary>
    <DispId(19)> _
    Function BeginDeleteSentence(ByVal Sentence As SentenceInfo) As Integer

    ''' <summary>
    ''' Begins to update a sentence from the server asynchronously.
    ''' </summary>
    <DispId(20)> _
    Function BeginUpdateSentence(ByVal Sentence As SentenceInfo) As Integer

    ''' <summary>
    ''' Begins an asynchronously add terminology operation.
    ''' </summary>
    <DispId(21)> _
    Function BeginAddTerminology(ByVal Pair As TerminologyPair) As Integer

    ''' <summary>
    ''' Adds a terminology relation to the server synchronously.
    ''' </summary>
    <DispId(22)> _
    Function AddTerminology(ByVal ProxyId As String, ByVal Pair As TerminologyPair) As TerminologyResult

    ''' <summary>
    ''' Deletes a terminology relation from the server synchronously.
    ''' </summary>
    <DispId(23)> _
    Function DeleteRelation(ByVal ProxyId As String, ByVal Relation As RelationInfo) As TerminologyResult

    ''' <summary>
    ''' Begins to delete a relation asynchronously.
    ''' </summary>
    <DispId(24)> _
    Function BeginDeleteRelation(ByVal Relation As RelationInfo) As Integer

    ''' <summary>
    ''' Modifies a lemma synchronously.
    ''' </summary>
    <DispId(25)> _
    Function UpdateLemma(ByVal ProxyId As String, ByVal Lemma As LemmaInfo) As TerminologyResult

    ''' <summary>
    ''' Begins to modify a lemma asynchronously.
    ''' </summary>
    <DispId(26)> _
    Function BeginUpdateLemma(ByVal Lemma As LemmaInfo) As Integer

    ''' <summary>
    ''' Returns the list of available languages.
    ''' </summary>
    <DispId(27)> _
    Function GetAvailableLanguages(ByVal ProxyId As String, ByVal ForceUpdate As Boolean) As Language()

    ''' <summary>
    ''' Returns available terminology attribute types.
    ''' </summary>
    <DispId(28)> _
    Function GetTerminologyAttributeTypes(ByVal ProxyId As String, ByVal ForceUpdate As Boolean) As TerminologyAttributeTypeDictionary

    ''' <summary>
    ''' Performs a synchronous batch scan operation.
    ''' </summary>
    <DispId(29)> _
    Function BatchScan(ByVal ProxyId As String, ByVal BatchScanInfo As BatchScanInfo) As BatchScanResult

    ''' <summary>
    ''' Performs a synchronous batch lookup operation.
    ''' </summary>
    <DispId(30)> _
    Function BatchLookup(ByVal ProxyId As String, ByVal BatchLookupInfo As BatchLookupInfo) As BatchLookupResult

    ''' <summary>
    ''' Begins an asychronous batch scan operation.
    ''' </summary>
    <DispId(31)> _
    Function BeginBatchScan(ByVal BatchScanInfo As BatchScanInfo) As Integer

    ''' <summary>
    ''' Begins an asychronous batch lookup operation.
    ''' </summary>
    <DispId(32)> _
    Function BeginBatchLookup(ByVal BatchLookupInfo As BatchLookupInfo) As Integer

    ''' <summary>
    ''' Requests a floating license authorization.
    ''' </summary>
    <DispId(33)> _
    Function RequestFloatingLicense(ByVal ProxyId As String, ByVal FloatingLicenseInfo As FloatingLicenseInfo) As FloatingLicenseResult

#Region " Product Management 2006 "

    ''' <summary>
    ''' Updates a project definition synchronously.
    ''' </summary>
    <DispId(34)> _
    Function UpdateProject(ByVal ProxyId As String, ByVal ProjectInfo As ProjectInfo) As ProjectResult

    ''' <summary>
    ''' Updates a project definition asynchronously.
    ''' </summary>
    <DispId(35)> _
    Function BeginUpdateProject(ByVal ProjectInfo As ProjectInfo) As Integer

    ''' <summary>
    ''' Performs a synchronous auto search operation.
    ''' </summary>
    <DispId(36)> _
    Function AutoSearch(ByVal ProxyId As String, ByVal AutoSearchInfo As AutoSearchInfo) As AutoSearchResult

    ''' <summary>
    ''' Performs an asynchronous auto search operation.
    ''' </summary>
    <DispId(37)> _
    Function BeginAutoSearch(ByVal AutoSearchInfo As AutoSearchInfo) As Integer


    ''' <summary>
    ''' Updates a project package synchronously.
    ''' </summary>
    <DispId(38)> _
    Function UpdateProjectPackage(ByVal ProxyId As String, ByVal ProjectPackageInfo As ProjectPackageInfo) As ProjectPackageResult

    ''' <summary>
    ''' Updates a project package asynchronously.
    ''' </summary>
    <DispId(39)> _
    Function BeginUpdateProjectPackage(ByVal ProjectPackageInfo As ProjectPackageInfo) As Integer

#End Region

End Interface

<Guid("CBE12D9A-F75A-4e59-8B53-DB73B6AE20E4")> _
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
<ComVisible(True)> _
Public Interface ITMServerEnablerEvents

    <DispId(1)> _
    Sub Completed()

    <DispId(2)> _
    Sub Progress(ByVal PercentComplete As Short)

    <DispId(3)> _
    Sub ScanCompleted(ByVal Results As ScanResult)

    <DispId(4)> _
    Sub LookupCompleted(ByVal Results As LookupResult)

    <DispId(5)> _
    Sub AddTranslationPairCompleted(ByVal Results As MemoryResultDictionary)

    <DispId(6)> _
    Sub AddTranslationPairsCompleted(ByVal Results As AddPairsResult)

    <DispId(7)> _
    Sub DeleteSentenceCompleted(ByVal Results As MemoryResult)

    <DispId(8)> _
    Sub UpdateSentenceCompleted(ByVal Results As MemoryResult)

    <DispId(9)> _
    Sub AddTerminologyCompleted(ByVal Results As TerminologyResult)

    <DispId(10)> _
    Sub DeleteRelationCompleted(ByVal Results As TerminologyResult)

    <DispId(11)> _
    Sub UpdateLemmaCompleted(ByVal Results As TerminologyResult)

    <DispId(12)> _
    Sub BatchScanCompleted(ByVal Results As BatchScanResult)

    <DispId(13)> _
    Sub BatchLookupCompleted(ByVal Results As BatchLookupResult)

    <DispId(14)> _
    Sub UpdateProjectCompleted(ByVal Results As ProjectResult)

    <DispId(15)> _
    Sub AutoSearchCompleted(ByVal Results As AutoSearchResult)

End Interface
