Imports Dranoto.TMServer.Base
Imports Dranoto.TMServer.Design

''' <summary>
''' Every operation comes as a Begin/End pair in the standard .NET asynchronous pattern. The
''' IAsyncResult returned by a Begin call is passed to the matching End call, which returns that
''' operation's typed result. Each Begin also takes a callback and an AsyncCallState.
''' </summary>
Public Interface IClientProxy
    Inherits IService

    ''' <summary>
    ''' Scan and Lookup each take a request object and return their own result type. BatchScan and
    ''' BatchLookup further down follow the same shape for batch requests.
    ''' </summary>
    Function BeginScan(ByVal ScanInfo As ScanInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndScan(ByVal ar As IAsyncResult) As ScanResult
    Function BeginLookup(ByVal LookupInfo As LookupInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndLookup(ByVal ar As IAsyncResult) As LookupResult
    Function BeginAddTranslationPair(ByVal TranslationPair As TranslationPair, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndAddTranslationPair(ByVal ar As IAsyncResult) As MemoryResult
    Function BeginAddTranslationPairs(ByVal Pairs As ProjectTranslationPairs, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndAddTranslationPairs(ByVal ar As IAsyncResult) As AddPairsResult
    ''' <summary>
    ''' The Begin members for delete and update come before both of their End members. Each End must
    ''' still receive the IAsyncResult from its own Begin, even though DeleteSentence and
    ''' UpdateSentence both return MemoryResult.
    ''' </summary>
    Function BeginDeleteSentence(ByVal Sentence As SentenceInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function BeginUpdateSentence(ByVal Sentence As SentenceInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndDeleteSentence(ByVal ar As IAsyncResult) As MemoryResult
    Function EndUpdateSentence(ByVal ar As IAsyncResult) As MemoryResult
    ''' <summary>
    ''' AddTerminology, DeleteRelation and UpdateLemma all end with a TerminologyResult, so callers
    ''' can handle their outcomes the same way.
    ''' </summary>
    Function BeginAddTerminology(ByVal Pair As TerminologyPair, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndAddTerminology(ByVal ar As IAsyncResult) As TerminologyResult
    Function BeginDeleteRelation(ByVal Relation As RelationInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndDeleteRelation(ByVal ar As IAsyncResult) As TerminologyResult
    Function BeginUpdateLemma(ByVal Lemma As LemmaInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndUpdateLemma(ByVal ar As IAsyncResult) As TerminologyResult
    Function BeginBatchScan(ByVal BatchScanInfo As BatchScanInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndBatchScan(ByVal ar As IAsyncResult) As BatchScanResult
    Function BeginBatchLookup(ByVal BatchLookupInfo As BatchLookupInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndBatchLookup(ByVal ar As IAsyncResult) As BatchLookupResult
    Function BeginUpdateProject(ByVal ProjectInfo As ProjectInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndUpdateProject(ByVal ar As IAsyncResult) As ProjectResult
    Function BeginAutoSearch(ByVal AutoSearchInfo As AutoSearchInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndAutoSearch(ByVal ar As IAsyncResult) As AutoSearchResult
    Function BeginUpdateProjectPackage(ByVal ProjectPackageInfo As ProjectPackageInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As IAsyncResult
    Function EndUpdateProjectPackage(ByVal ar As IAsyncResult) As ProjectPackageResult
    ''' <summary>
    ''' Configure takes the ProxyConfiguration that holds the endpoint URIs and credentials.
    ''' </summary>
    Sub Configure(ByVal MyConfiguration As ProxyConfiguration)
    Sub Dispose()
    ''' <summary>
    ''' Because GetHashCode is redeclared here, a Visual Basic class implementing the interface must
    ''' map it explicitly with Implements IClientProxy.GetHashCode.
    ''' </summary>
    Function GetHashCode() As Integer
    ReadOnly Property Id() As String
    ReadOnly Property Configuration() As ProxyConfiguration
    ReadOnly Property IsConfigured() As Boolean
    ReadOnly Property IsForReading() As Boolean
    ReadOnly Property IsForWriting() As Boolean
    ReadOnly Property IsInAsyncCall() As Boolean

    ''' <summary>
    ''' Progress carries ProgressEventArgs. Completed carries plain EventArgs, so it reports no
    ''' result data.
    ''' </summary>
    Event Progress As ProgressEventHandler
    Event Completed As CompletedEventHandler

    ''' <summary>
    ''' These delegates are nested in the interface, so outside code names them as
    ''' IClientProxy.CompletedEventHandler and IClientProxy.ProgressEventHandler.
    ''' </summary>
    Delegate Sub CompletedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Delegate Sub ProgressEventHandler(ByVal sender As Object, ByVal e As ProgressEventArgs)

End Interface
