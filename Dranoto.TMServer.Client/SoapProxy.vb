Imports Dranoto.TMServer.Base

Imports Microsoft.Web.Services3
Imports Microsoft.Web.Services3.Addressing
Imports Microsoft.Web.Services3.Messaging
Imports Microsoft.Web.Services3.Security
Imports Microsoft.Web.Services3.Security.Tokens

Imports Zendaren.Components.Tracing

Imports System.Configuration
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml

''' <summary>
''' Wraps most of the WTK Reference-generated proxy
''' and hides it from the client, while exposing a very
''' specialized interface to the TeamMServer client applications
''' </summary>
''' <remarks>
''' Clients do NOT have to explicitly instantiate instances of this class if
''' their AppConfig has the <configSections>,<section>,
''' <Dranoto.TMServer.Client>,<SoapProxy> entries in it.
''' <para>If client applications want to configure the proxy instance and 
''' pass it to the Tms object instance dynamically, then they can
''' just instantiate an instance of this class using one of the overloaded
''' constructors that receive a ProxyConfiguration instance as an agument</para>
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    Public Class SoapProxy : Inherits Microsoft.Web.Services3.Messaging.SoapClient
    Implements IClientProxy, IDisposable

#Region "Fields"

    ''' <summary>
    ''' Becomes True only at the end of Configure. The IsConfigured setter also clears
    ''' m_Configuration when this is set to False, so the two fields change together.
    ''' </summary>
    Protected m_IsConfigured As Boolean
    ''' <summary>
    ''' Replaced by Configure before IsConfigured is raised, and reset to Nothing by Dispose through
    ''' the IsConfigured setter.
    ''' </summary>
    Protected m_Configuration As ProxyConfiguration
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow whichever instance is assigned.
    ''' Replacing the receiver in ConfigureEventReceiver therefore moves the Progress and Completed
    ''' handlers to the new instance.
    ''' </summary>
    Protected WithEvents m_EventReceiver As EventReceiver
    ''' <summary>
    ''' Holds the URI whose port ConfigureEventReceiver actually opened. ConfigureHeader sends it in
    ''' every request, and Dispose rebuilds the endpoint from it to remove the receiver.
    ''' </summary>
    Protected m_EventReceiverUri As String
    ''' <summary>
    ''' Raised by BeginAsyncCall and lowered by EndAsyncCall or by a Begin call that throws. While
    ''' it is True, CheckStatusForCall, CallService and Dispose all refuse to proceed.
    ''' </summary>
    Protected m_IsInAsyncCall As Boolean
    ''' <summary>
    ''' Replaced only when it is missing or its lifetime has expired. Configure and Dispose leave it
    ''' as is, so a token obtained under one configuration is reused after reconfiguring until it
    ''' expires.
    ''' </summary>
    Protected m_Sct As SecurityContextToken   'Security Context Token (cached)

    ''' <summary>
    ''' Filled lazily by GetAvailableLanguages and kept until a ForceUpdate call refreshes it.
    ''' Neither Configure nor Dispose clears it.
    ''' </summary>
    Protected m_ServerAvailableLanguages As Language()
    ''' <summary>
    ''' The same lazy cache pattern, filled by GetTerminologyAttributeTypes.
    ''' </summary>
    Protected m_ServerTerminologyAttributeTypes As TerminologyAttributeTypeDictionary

#End Region

#Region "POG Read only overriden/implemented methods"

    ''' <summary>
    ''' Both events are re-raised from the event receiver handlers with this proxy as sender, so
    ''' subscribers receive the proxy rather than the EventReceiver instance.
    ''' </summary>
    Public Event Progress(ByVal sender As Object, ByVal e As ProgressEventArgs) Implements IClientProxy.Progress
    Public Event Completed(ByVal sender As Object, ByVal e As EventArgs) Implements IClientProxy.Completed

    ''' <summary>
    ''' Used internally to call ***Async methods in the web method proxy instance
    ''' the Get/EndResults() pair is encapsulated and remains hidden from the client
    ''' application.
    ''' </summary>
    ''' <param name="ScanInfo"></param>
    ''' <param name="Callback"></param>
    ''' <param name="State"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BeginScan(ByVal ScanInfo As Dranoto.TMServer.Base.ScanInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginScan
        ' Scan is checked at the Read level. Its result must be collected with EndScan, which also
        ' lowers the async flag so the next call is accepted.
        Return BeginAsyncCall(ScanInfo, Callback, State, ProxyOperations.Read, "Scan")
    End Function

    ''' <summary>
    ''' Used internally to call ***Async methods in the web method proxy instance
    ''' the Get/EndResults() pair is encapsulated and remains hidden from the client
    ''' application.
    ''' </summary>
    ''' <param name="TranslationPair"></param>
    ''' <param name="Callback"></param>
    ''' <param name="State"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BeginAddTranslationPair(ByVal TranslationPair As Dranoto.TMServer.Base.TranslationPair, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginAddTranslationPair
        ' Checked at the Write level. It is collected through IClientProxy.EndAddTranslationPair,
        ' which reads the response as a MemoryResult.
        Return BeginAsyncCall(TranslationPair, Callback, State, ProxyOperations.Write, "AddTranslationPair")
    End Function

    ''' <summary>
    ''' Used internally to call ***Async methods in the web method proxy instance
    ''' the Get/EndResults() pair is encapsulated and remains hidden from the client
    ''' application.
    ''' </summary>
    ''' <param name="Pairs"></param>
    ''' <param name="Callback"></param>
    ''' <param name="State"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BeginAddTranslationPairs(ByVal Pairs As Dranoto.TMServer.Base.ProjectTranslationPairs, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginAddTranslationPairs
        ' Checked at the Write level. EndAddTranslationPairs reads the response as an
        ' AddPairsResult.
        Return BeginAsyncCall(Pairs, Callback, State, ProxyOperations.Write, "AddTranslationPairs")
    End Function

    ''' <summary>
    ''' Used internally to call ***Async methods in the web method proxy instance
    ''' the Get/EndResults() pair is encapsulated and remains hidden from the client
    ''' application.
    ''' </summary>
    ''' <param name="Info"></param>
    ''' <param name="Callback"></param>
    ''' <param name="State"></param>
    ''' <param name="ProxyOperation"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function BeginAsyncCall(ByVal Info As Object, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState, ByVal ProxyOperation As ProxyOperations, ByVal SoapAction As String) As System.IAsyncResult
        Dim Ar As System.IAsyncResult = Nothing
        ' The status check runs before the envelope is built, so an unconfigured or busy proxy
        ' throws before contacting the token issuer. Building the envelope may request a new
        ' token, and a failure there happens while the flag is still down.
        CheckStatusForCall(ProxyOperation)
        Dim Envelope As SoapEnvelope = GetEnvelope(Info, SoapAction)
        ' The flag is set before BeginSendRequestResponse, so a callback that calls End*** at once
        ' clears it; a Begin call that throws clears it again and leaves the proxy usable. While
        ' it is set, every other call, CallService and Dispose are refused, which allows one
        ' outstanding asynchronous call per proxy.
        IsInAsyncCall = True
        Try
            ' The SoapAction string is both the WSE action name and the suffix of the addressing
            ' action set in ConfigureHeader. State is handed to the base call along with Callback.
            Ar = MyBase.BeginSendRequestResponse(SoapAction, Envelope, Callback, State)
        Catch
            IsInAsyncCall = False
            Throw
        End Try
        ' The IAsyncResult returned here must later be passed to the matching End method; until
        ' then every other call on this proxy is refused.
        Return Ar
    End Function

    Public Function BeginLookup(ByVal LookupInfo As Dranoto.TMServer.Base.LookupInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginLookup
        ' Checked at the Read level; collected with EndLookup as a LookupResult.
        Return BeginAsyncCall(LookupInfo, Callback, State, ProxyOperations.Read, "Lookup")
    End Function

    Public Function BeginDeleteSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginDeleteSentence
        ' Checked at the Write level; EndDeleteSentence reads the response as a MemoryResult.
        Return BeginAsyncCall(Sentence, Callback, State, ProxyOperations.Write, "DeleteSentence")
    End Function

    Public Function BeginUpdateSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginUpdateSentence
        Return BeginAsyncCall(Sentence, Callback, State, ProxyOperations.Write, "UpdateSentence")
    End Function

    Public Function BeginAddTerminology(ByVal Pair As TerminologyPair, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginAddTerminology
        ' The terminology writes (this one, DeleteRelation and UpdateLemma) all end through
        ' EndTerminologyOperation.
        Return BeginAsyncCall(Pair, Callback, State, ProxyOperations.Write, "AddTerminology")
    End Function

    Public Function BeginDeleteRelation(ByVal Relation As RelationInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginDeleteRelation
        Return BeginAsyncCall(Relation, Callback, State, ProxyOperations.Write, "DeleteRelation")
    End Function

    Public Function BeginUpdateLemma(ByVal Lemma As LemmaInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginUpdateLemma
        Return BeginAsyncCall(Lemma, Callback, State, ProxyOperations.Write, "UpdateLemma")
    End Function

#Region "End***() methods"

    ''' <summary>
    ''' This is the common end step for the three terminology operations. The private interface End
    ''' methods below forward here, so they differ only in the interface member they satisfy.
    ''' </summary>
    Public Function EndTerminologyOperation(ByVal ar As System.IAsyncResult) As TerminologyResult
        Return EndAsyncCall(ar, GetType(TerminologyResult))
    End Function

    Private Function EndIClientProxy_AddTerminology(ByVal ar As System.IAsyncResult) As TerminologyResult Implements IClientProxy.EndAddTerminology
        Return EndTerminologyOperation(ar)
    End Function

    Private Function EndIClientProxy_UpdateLemma(ByVal ar As System.IAsyncResult) As TerminologyResult Implements IClientProxy.EndUpdateLemma
        Return EndTerminologyOperation(ar)
    End Function

    Private Function EndIClientProxy_DeleteRelation(ByVal ar As System.IAsyncResult) As TerminologyResult Implements IClientProxy.EndDeleteRelation
        Return EndTerminologyOperation(ar)
    End Function

    ''' <summary>
    ''' This is the common end step for the sentence and single-pair memory operations, reached
    ''' through the private interface implementations below.
    ''' </summary>
    Public Function EndMemoryOperation(ByVal ar As System.IAsyncResult) As MemoryResult
        Return EndAsyncCall(ar, GetType(MemoryResult))
    End Function

    Private Function EndIClientProxy_UpdateSentence(ByVal ar As System.IAsyncResult) As MemoryResult Implements IClientProxy.EndUpdateSentence
        Return EndMemoryOperation(ar)
    End Function

    Private Function EndIClientProxy_DeleteSentence(ByVal ar As System.IAsyncResult) As MemoryResult Implements IClientProxy.EndDeleteSentence
        Return EndMemoryOperation(ar)
    End Function

    Private Function EndIClientProxy_AddTranslationPair(ByVal ar As System.IAsyncResult) As MemoryResult Implements IClientProxy.EndAddTranslationPair
        Return EndMemoryOperation(ar)
    End Function

    Public Function EndLookup(ByVal ar As System.IAsyncResult) As LookupResult Implements IClientProxy.EndLookup
        Return EndAsyncCall(ar, GetType(LookupResult))
    End Function

    Public Function EndScan(ByVal ar As System.IAsyncResult) As ScanResult Implements IClientProxy.EndScan
        Return EndAsyncCall(ar, GetType(ScanResult))
    End Function

    ''' <summary>
    ''' Both failure and success pass through the Finally block, which lowers IsInAsyncCall. This
    ''' happens whether the response arrives, deserialization fails or the type check throws, so the
    ''' proxy accepts new calls afterwards.
    ''' </summary>
    Private Function EndAsyncCall(ByVal ar As System.IAsyncResult, ByVal ResultType As System.Type) As EngineResult
        Dim Result As EngineResult

        Try
            ' The DirectCast to EngineResult means any expected result type must derive from
            ' EngineResult. Otherwise an InvalidCastException is raised, still with the flag
            ' cleared.
            Result = DirectCast(MyBase.EndSendRequestResponse(ar).GetBodyObject(ResultType), EngineResult)
            ' The type test is exact rather than assignable. A body that deserializes to Nothing,
            ' or to a subclass of the requested type, raises SoapProxyException.
            If (Result Is Nothing) OrElse (Result.GetType IsNot ResultType) Then Throw New SoapProxyException(ExHandler.GetString("NotAValidResult"))
        Catch
            Throw
        Finally
            IsInAsyncCall = False
        End Try

        Return Result
    End Function

    Public Function EndAddTranslationPairs(ByVal ar As System.IAsyncResult) As AddPairsResult Implements IClientProxy.EndAddTranslationPairs
        Return EndAsyncCall(ar, GetType(AddPairsResult))
    End Function

#End Region

#End Region

#Region "IClientProxy interface methods"
    Public Function BeginBatchScan(ByVal BatchScanInfo As BatchScanInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginBatchScan
        ' Checked at the Read level; EndBatchScan reads the response as a BatchScanResult.
        Return BeginAsyncCall(BatchScanInfo, Callback, State, ProxyOperations.Read, "BatchScan")
    End Function

    Public Function EndBatchScan(ByVal ar As System.IAsyncResult) As BatchScanResult Implements IClientProxy.EndBatchScan
        Return EndAsyncCall(ar, GetType(BatchScanResult))
    End Function

    Public Function BeginBatchLookup(ByVal BatchLookupInfo As BatchLookupInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginBatchLookup
        ' Checked at the Read level; EndBatchLookup reads the response as a BatchLookupResult.
        Return BeginAsyncCall(BatchLookupInfo, Callback, State, ProxyOperations.Read, "BatchLookup")
    End Function
    Public Function EndBatchLookup(ByVal ar As System.IAsyncResult) As BatchLookupResult Implements IClientProxy.EndBatchLookup
        Return EndAsyncCall(ar, GetType(BatchLookupResult))
    End Function

    Public Function BeginUpdateProject(ByVal ProjectInfo As ProjectInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginUpdateProject
        ' Checked at the Write level; EndUpdateProject reads the response as a ProjectResult.
        Return BeginAsyncCall(ProjectInfo, Callback, State, ProxyOperations.Write, "UpdateProject")
    End Function

    Public Function EndUpdateProject(ByVal ar As System.IAsyncResult) As ProjectResult Implements IClientProxy.EndUpdateProject
        Return EndAsyncCall(ar, GetType(ProjectResult))
    End Function

    Public Function BeginAutoSearch(ByVal AutoSearchInfo As AutoSearchInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginAutoSearch
        ' Checked at the Read level; EndAutoSearch reads the response as an AutoSearchResult.
        Return BeginAsyncCall(AutoSearchInfo, Callback, State, ProxyOperations.Read, "AutoSearch")
    End Function

    Public Function EndAutoSearch(ByVal ar As System.IAsyncResult) As AutoSearchResult Implements IClientProxy.EndAutoSearch
        Return EndAsyncCall(ar, GetType(AutoSearchResult))
    End Function

    Public Function BeginUpdateProjectPackage(ByVal ProjectPackageInfo As ProjectPackageInfo, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult Implements IClientProxy.BeginUpdateProjectPackage
        ' Checked at the Write level; EndUpdateProjectPackage reads the response as a
        ' ProjectPackageResult.
        Return BeginAsyncCall(ProjectPackageInfo, Callback, State, ProxyOperations.Write, "UpdateProjectPackage")
    End Function

    Public Function EndUpdateProjectPackage(ByVal ar As System.IAsyncResult) As ProjectPackageResult Implements IClientProxy.EndUpdateProjectPackage
        Return EndAsyncCall(ar, GetType(ProjectPackageResult))
    End Function

    Public Function AddTranslationPairs(ByVal Pairs As Base.ProjectTranslationPairs) As Base.AddPairsResult Implements IClientProxy.AddTranslationPairs
        ' Blocking calls check the access level here. CallService then repeats only the
        ' configuration and async checks.
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(Pairs, "AddTranslationPairs", GetType(AddPairsResult)), AddPairsResult)
    End Function

    Public Function AddTranslationPair(ByVal TranslationPair As Base.TranslationPair) As Base.MemoryResult Implements IClientProxy.AddTranslationPair
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(TranslationPair, "AddTranslationPair", GetType(MemoryResult)), MemoryResult)
    End Function

    Public Function IsAlive() As Boolean Implements IClientProxy.IsAlive
        ' Checked at the None level and sent with no body object, so GetEnvelope leaves the
        ' request body empty.
        CheckStatusForCall(ProxyOperations.None)
        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "About to call the web method IsAlive()")
        ' If the response body deserializes to Nothing, CBool(Nothing) yields False, so an empty
        ' reply reads as not alive instead of throwing.
        Return CBool(CallService(Nothing, "IsAlive", GetType(Boolean)))
    End Function

    Public Function Scan(ByVal ScanInfo As ScanInfo) As Base.ScanResult Implements IClientProxy.Scan
        CheckStatusForCall(ProxyOperations.Read)
        Return DirectCast(CallService(ScanInfo, "Scan", GetType(ScanResult)), ScanResult)
    End Function

    Public Function Lookup(ByVal LookupInfo As LookupInfo) As LookupResult Implements IClientProxy.Lookup
        CheckStatusForCall(ProxyOperations.Read)
        Return CType(CallService(LookupInfo, "Lookup", GetType(LookupResult)), LookupResult)
    End Function

    ''' <summary>
    ''' Public entry for every blocking call. It re-checks configuration and the async flag but not
    ''' AllowedOperations, which the typed wrappers test beforehand through CheckStatusForCall. The
    ''' result is returned untyped with no comparison against ResultType: a Nothing body comes back
    ''' as Nothing, and a mismatched object fails only at the caller's cast.
    ''' </summary>
    Public Function CallService(ByVal Info As Object, ByVal SoapAction As String, ByVal ResultType As System.Type) As Object
        Dim Result As Object = Nothing
        Dim RequestEnvelope As SoapEnvelope = Nothing
        Dim ResponseEnvelope As SoapEnvelope = Nothing

        If IsConfigured AndAlso (Not IsInAsyncCall) Then
            RequestEnvelope = GetEnvelope(Info, SoapAction)
            Try
                ' SendRequestResponse waits for the response envelope. Any exception propagates
                ' unchanged, and because the async flag is never touched on this path, a failed
                ' blocking call leaves the proxy state as it was.
                ResponseEnvelope = MyBase.SendRequestResponse(SoapAction, RequestEnvelope)
            Catch ex As Exception
                Throw
            End Try
            ' ResultType only guides deserialization of the body here; the caller decides how to
            ' cast the object.
            Result = ResponseEnvelope.GetBodyObject(ResultType)
        Else
            ' The same ProxyNotConfigured SoapProxyException covers both an unconfigured proxy and
            ' one with an asynchronous call pending.
            ThrowProxyNotConfiguredException()
        End If

        Return Result
    End Function

    Public Function GetScoringValues() As ScoringValues Implements IClientProxy.GetScoringValues
        CheckStatusForCall(ProxyOperations.None)
        ' Fetched from the server on every call, unlike languages and attribute types, which are
        ' cached.
        Return DirectCast(CallService(Nothing, "GetScoringValues", GetType(ScoringValues)), ScoringValues)
    End Function

    Public Function DeleteSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo) As Dranoto.TMServer.Base.MemoryResult Implements IClientProxy.DeleteSentence
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(Sentence, "DeleteSentence", GetType(MemoryResult)), MemoryResult)
    End Function

    Public Function UpdateSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo) As Dranoto.TMServer.Base.MemoryResult Implements IClientProxy.UpdateSentence
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(Sentence, "UpdateSentence", GetType(MemoryResult)), MemoryResult)
    End Function

    Public Function AddTerminology(ByVal Pair As Dranoto.TMServer.Base.TerminologyPair) As Dranoto.TMServer.Base.TerminologyResult Implements IClientProxy.AddTerminology
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(Pair, "AddTerminology", GetType(TerminologyResult)), TerminologyResult)
    End Function

    Public Function DeleteRelation(ByVal Relation As Dranoto.TMServer.Base.RelationInfo) As Dranoto.TMServer.Base.TerminologyResult Implements IClientProxy.DeleteRelation
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(Relation, "DeleteRelation", GetType(TerminologyResult)), TerminologyResult)
    End Function

    Public Function UpdateLemma(ByVal Lemma As Dranoto.TMServer.Base.LemmaInfo) As Dranoto.TMServer.Base.TerminologyResult Implements IClientProxy.UpdateLemma
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(Lemma, "UpdateLemma", GetType(TerminologyResult)), TerminologyResult)
    End Function

    Public Function GetAvailableLanguages(ByVal ForceUpdate As Boolean) As Dranoto.TMServer.Base.Language() Implements IClientProxy.GetAvailableLanguages
        CheckStatusForCall(ProxyOperations.None)
        ' The server is asked only on the first call or when ForceUpdate is True. For example,
        ' calling with False twice sends one request and returns the same array instance both
        ' times. CheckStatusForCall still runs first, so even a cached read throws while
        ' unconfigured or while an async call is pending.
        If ForceUpdate OrElse (m_ServerAvailableLanguages Is Nothing) Then
            m_ServerAvailableLanguages = DirectCast(CallService(Nothing, "GetAvailableLanguages", GetType(Language())), Language())
        End If
        Return m_ServerAvailableLanguages
    End Function

    Public Function GetTerminologyAttributeTypes(ByVal ForceUpdate As Boolean) As Dranoto.TMServer.Base.TerminologyAttributeTypeDictionary Implements IClientProxy.GetTerminologyAttributeTypes
        CheckStatusForCall(ProxyOperations.None)
        ' Uses the same cache rule as GetAvailableLanguages: fetch on first use or on ForceUpdate,
        ' otherwise return the stored dictionary.
        If ForceUpdate OrElse (m_ServerTerminologyAttributeTypes Is Nothing) Then
            m_ServerTerminologyAttributeTypes = DirectCast(CallService(Nothing, "GetTerminologyAttributeTypes", GetType(Dranoto.TMServer.Base.TerminologyAttributeTypeDictionary)), Dranoto.TMServer.Base.TerminologyAttributeTypeDictionary)
        End If
        Return m_ServerTerminologyAttributeTypes
    End Function

    Public Function BatchScan(ByVal BatchScanInfo As Dranoto.TMServer.Base.BatchScanInfo) As Dranoto.TMServer.Base.BatchScanResult Implements IClientProxy.BatchScan
        CheckStatusForCall(ProxyOperations.Read)
        Return DirectCast(CallService(BatchScanInfo, "BatchScan", GetType(BatchScanResult)), BatchScanResult)
    End Function

    Public Function BatchLookup(ByVal BatchLookupInfo As Dranoto.TMServer.Base.BatchLookupInfo) As Dranoto.TMServer.Base.BatchLookupResult Implements IClientProxy.BatchLookup
        CheckStatusForCall(ProxyOperations.Read)
        Return DirectCast(CallService(BatchLookupInfo, "BatchLookup", GetType(BatchLookupResult)), BatchLookupResult)
    End Function

    Public Function RequestFloatingLicense(ByVal FloatingLicenseInfo As Dranoto.TMServer.Base.FloatingLicenseInfo) As Dranoto.TMServer.Base.FloatingLicenseResult Implements IClientProxy.RequestFloatingLicense
        ' Checked at the None level, like IsAlive and the metadata getters, rather than Read or
        ' Write.
        CheckStatusForCall(ProxyOperations.None)
        Return DirectCast(CallService(FloatingLicenseInfo, "RequestFloatingLicense", GetType(FloatingLicenseResult)), FloatingLicenseResult)
    End Function

    Public Function UpdateProject(ByVal ProjectInfo As Dranoto.TMServer.Base.ProjectInfo) As Dranoto.TMServer.Base.ProjectResult Implements IClientProxy.UpdateProject
        CheckStatusForCall(ProxyOperations.Write)
        ' Checked at the Write level and returned as a ProjectResult.
        Return DirectCast(CallService(ProjectInfo, "UpdateProject", GetType(ProjectResult)), ProjectResult)
    End Function

    Public Function AutoSearch(ByVal AutoSearchInfo As Dranoto.TMServer.Base.AutoSearchInfo) As Dranoto.TMServer.Base.AutoSearchResult Implements IClientProxy.AutoSearch
        CheckStatusForCall(ProxyOperations.Read)
        ' Checked at the Read level and returned as an AutoSearchResult.
        Return DirectCast(CallService(AutoSearchInfo, "AutoSearch", GetType(AutoSearchResult)), AutoSearchResult)
    End Function

    Public Function UpdateProjectPackage(ByVal ProjectPackageInfo As Dranoto.TMServer.Base.ProjectPackageInfo) As Dranoto.TMServer.Base.ProjectPackageResult Implements IClientProxy.UpdateProjectPackage
        CheckStatusForCall(ProxyOperations.Write)
        Return DirectCast(CallService(ProjectPackageInfo, "UpdateProjectPackage", GetType(ProjectPackageResult)), ProjectPackageResult)
    End Function
#End Region

#Region "Protected service methods"

    ''' <summary>
    ''' Creates a configured SoapEnvelope carrying the given body object
    ''' </summary>
    ''' <param name="BodyObject">A Soap compliant object instance passed to the service method</param>
    ''' <param name="SoapAction">The name of the service function to be used as the SoapAction header</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEnvelope(ByVal BodyObject As Object, ByVal SoapAction As String) As SoapEnvelope
        ' Header and security are applied first, then the body. A Nothing body object leaves the
        ' body empty, which is how IsAlive and the Get methods send their requests.
        Dim Envelope As New SoapEnvelope

        ConfigureEnvelope(Envelope, SoapAction)
        If BodyObject IsNot Nothing Then
            Try
                Envelope.SetBodyObject(BodyObject)
            Catch ex As Exception
                ' Builds one trace text from the outer message and its stack trace, then appends
                ' each inner exception's message in turn, separated by blank lines. The original
                ' exception is rethrown afterwards, so callers still see it unchanged.
                Dim Msg As String = ex.Message & System.Environment.NewLine & ex.StackTrace
                Dim InnerEx As Exception = ex.InnerException
                Do While InnerEx IsNot Nothing
                    Msg &= System.Environment.NewLine & System.Environment.NewLine & InnerEx.Message
                    InnerEx = InnerEx.InnerException
                Loop
                Tracing.Instance.Trace(Tracing.ts.TraceError, Msg)
                Throw
            End Try
        End If

        Return Envelope
    End Function

    ''' <summary>
    ''' Sets the addressing header, attaches the security context token and adds signing and
    ''' encryption elements as the configuration asks. A null envelope or an unconfigured proxy is
    ''' rejected instead.
    ''' </summary>
    Protected Sub ConfigureEnvelope(ByVal Envelope As SoapEnvelope, ByVal SoapAction As String)
        If Envelope IsNot Nothing AndAlso IsConfigured Then
            ConfigureHeader(Envelope, SoapAction)
            ' A new token is requested from TokenIssuerProxy only when none is cached or the
            ' cached one has expired. Otherwise every envelope reuses the same m_Sct.
            If (m_Sct Is Nothing) OrElse (m_Sct.LifeTime.IsExpired) Then
                Dim TokenClient As TokenIssuerProxy = New TokenIssuerProxy()
                m_Sct = TokenClient.RequestSecurityContextToken(Configuration)
            End If
            Envelope.Context.Security.Tokens.Add(m_Sct)
            ' Each flag independently adds an element built on the same token. With Encrypt True
            ' and Sign False, only EncryptedData is added. With both False, the token is attached
            ' but no element uses it.
            If Configuration.EncryptSecureConversation OrElse Configuration.SignSecureConversation Then
                If Configuration.EncryptSecureConversation Then
                    Envelope.Context.Security.Elements.Add(New EncryptedData(m_Sct))
                End If
                If Configuration.SignSecureConversation Then
                    Envelope.Context.Security.Elements.Add(New MessageSignature(m_Sct))
                End If
            End If
        Else
            ' A null envelope reports ArgumentNullException even on an unconfigured proxy. Only a
            ' non-null envelope on an unconfigured proxy reaches ThrowProxyNotConfiguredException.
            If Envelope Is Nothing Then Throw New ArgumentNullException("Envelope", ExHandler.GetString("NoEnvelope"))
            ThrowProxyNotConfiguredException()
        End If
    End Sub

    Protected Sub ConfigureHeader(ByVal Envelope As SoapEnvelope, ByVal SoapAction As String)
        If Envelope Is Nothing Then Throw New ArgumentNullException("Envelope")
        If SoapAction Is Nothing Then Throw New ArgumentNullException("SoapAction")

        ' The action is a fixed namespace prefix with SoapAction appended, so Scan yields an
        ' action ending in /Scan.
        Envelope.Context.Addressing.Action = New Action("http://www.dranoto.com/schema/TMServer/" & SoapAction)
        ' Reads m_Configuration directly. Within this class it is reached only through
        ' ConfigureEnvelope after the IsConfigured check, so the field is set at that point.
        If m_Configuration.ReceiveEvents Then
            'Create a TMServer element with a child EventReceiverUrl elem
            Dim eventreceiverUrl As XmlNode
            Dim tmsElement As XmlNode = Envelope.CreateElement("TMServer")
            eventreceiverUrl = Envelope.CreateElement("EventReceiverUrl")
            ' Carries the URI whose port ConfigureEventReceiver managed to open, including the
            ' chosen port number.
            eventreceiverUrl.InnerText = m_EventReceiverUri
            tmsElement.AppendChild(eventreceiverUrl)
            'Add the element to the Header
            Dim HeaderElement As XmlElement
            ' An existing header is reused, and CreateHeader runs only when the envelope has none
            ' yet, so the TMServer element ends up in a single header.
            If Envelope.Header Is Nothing Then
                HeaderElement = Envelope.CreateHeader
            Else
                HeaderElement = Envelope.Header
            End If
            HeaderElement.AppendChild(tmsElement)
        End If
    End Sub
#End Region

#Region "IClientProxy interface methods/properties -> Implementation"

    ''' <summary>
    ''' The setter replaces the configuration without validating it, updating Destination or setting
    ''' up the event receiver, and it leaves IsConfigured unchanged. Configure is the path that
    ''' performs all of these steps.
    ''' </summary>
    Public Property Configuration() As ProxyConfiguration Implements IClientProxy.Configuration
        Get
            Return m_Configuration
        End Get
        Set(ByVal Value As ProxyConfiguration)
            m_Configuration = Value
        End Set
    End Property

    ''' <summary>
    ''' Data member instance initialization constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal MyConfiguration As ProxyConfiguration)
        ' The checks duplicate those in Configure, so a Nothing or invalid configuration throws
        ' before any state is set.
        If MyConfiguration Is Nothing Then Throw New ArgumentNullException("MyConfiguration")
        If MyConfiguration.IsValid Then
            Configure(MyConfiguration)
        Else
            Throw New SoapProxyException(ExHandler.GetString("InvalidProxyConfig"))
        End If
    End Sub

    ''' <summary>
    ''' Configures the ProxyInstance Configuration and property
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Configure(ByVal MyConfiguration As ProxyConfiguration) Implements IClientProxy.Configure
        If MyConfiguration Is Nothing Then Throw New ArgumentNullException("MyConfiguration")
        If MyConfiguration.IsValid Then
            Me.m_Configuration = MyConfiguration
            ' A malformed DestinationUri makes the Uri constructor throw before IsConfigured
            ' changes, although m_Configuration has already been replaced by then.
            MyBase.Destination = New EndpointReference(New Uri(m_Configuration.DestinationUri))
            If (Configuration.ReceiveEvents) Then
                ConfigureEventReceiver()
            End If

            ' Raised only after the destination and the event receiver succeed, so IsConfigured
            ' being True means both steps completed.
            IsConfigured = True
        Else
            Throw New SoapProxyException(ExHandler.GetString("InvalidProxyConfig"))
        End If
    End Sub

    ''' <summary>
    ''' Configures the MyBase.SoapReceivers and 
    ''' sets the EndReceiverUri  (the MyBase.Destination EndPointRef Uri for receiving events)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ConfigureEventReceiver()
        ' Tries up to this many consecutive ports starting from the base port. For example, with
        ' base 18942 and the first two ports taken, 18942 and 18943 fail, 18944 opens, and the
        ' loop stops after three tries.
        Const EVENT_RECEIVER_MAX_PORTS As Integer = 5
        Dim OpenedPort As Boolean
        Dim TriedPorts As Integer
        Dim BasePort As Integer
        Dim EventReceiverUri As String

        ' This is the default first port; a configuration section with a nonzero EventReceiverPort
        ' replaces it.
        BasePort = 18942
        TriedPorts = 0
        ' A fresh EventReceiver is created on every call. Through the WithEvents field, the
        ' proxy's handlers move to the new instance.
        Me.EventReceiver = New EventReceiver
        ' A missing section returns Nothing and keeps the default port. A section of another type
        ' makes the DirectCast throw.
        Dim ProxySettings As TMServerEnablerInfo = DirectCast(ConfigurationManager.GetSection("Dranoto.TMServer.Client"), TMServerEnablerInfo)
        If (ProxySettings IsNot Nothing) AndAlso (ProxySettings.EventReceiverPort <> 0) Then
            BasePort = ProxySettings.EventReceiverPort
        End If
        Do Until (OpenedPort) OrElse (TriedPorts >= EVENT_RECEIVER_MAX_PORTS)
            EventReceiverUri = CreateEventReceiverUri(BasePort)
            Dim TmsEventsReceiver As New EndpointReference(New Uri(EventReceiverUri))
            ' An endpoint already in SoapReceivers, such as one left by an earlier Configure, is
            ' skipped like a busy port, and the search advances to the next port.
            If Not SoapReceivers.Contains(TmsEventsReceiver) Then
                Try
                    ' A port already in use surfaces as SocketException and moves the search on.
                    ' Any other exception propagates and ends the search.
                    SoapReceivers.Add(TmsEventsReceiver, Me.EventReceiver)
                    m_EventReceiverUri = EventReceiverUri
                    OpenedPort = True
                Catch ex As SocketException
                    'this exception will happen when trying to open a port which is already being used.
                    'try with the next port in the range
                    Tracing.Instance.Trace(Tracing.ts.TraceError, "The event receiver port could not be opened. The port may already be in use by another program or another instance.")
                    BasePort += 1
                    TriedPorts += 1
                Catch
                    Throw
                End Try
            Else
                BasePort += 1
                TriedPorts += 1
            End If
        Loop

        If Not OpenedPort Then
            ' Reached only after every attempt failed. With the default count, the message is
            ' formatted with 5.
            Throw New SoapProxyException(String.Format(My.Resources.Exceptions.EventReceiverAlreadyConfigured, EVENT_RECEIVER_MAX_PORTS.ToString(CultureInfo.InvariantCulture)))
        End If
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order: configured, no async call pending, then access level. Every
    ''' failure is an exception, so whenever this returns, it returns True.
    ''' </summary>
    Private Function CheckStatusForCall(ByVal RequiredAccessLevel As ProxyOperations) As Boolean
        Dim bOk As Boolean = True
        If Not IsConfigured Then
            Throw New ProxyConfigurationException(ExHandler.GetString("ProxyNotConfigured"))
        End If
        If IsInAsyncCall Then
            Throw New ProxyConfigurationException(ExHandler.GetString("ProxyInAsyncCall"))
        End If
        ' The level passes when all its bits appear in AllowedOperations. If Read and Write are
        ' distinct bits, requiring Write with AllowedOperations set to Read gives a value other
        ' than Write, and the formatted message names Write.
        If (RequiredAccessLevel And Configuration.AllowedOperations) = (RequiredAccessLevel) Then
        Else
            Throw New ProxyConfigurationException(String.Format(My.Resources.Exceptions.ProxyNotConfigured, RequiredAccessLevel.ToString))
        End If

        Return bOk
    End Function

    Private Function CreateEventReceiverUri(ByVal Port As Integer) As String
        ' Concatenates the configured protocol prefix as is, the local host name, the port and a
        ' fixed path, so the prefix must carry its own separator. For port 18944, the URI ends in
        ' ":18944/TeamMServerEvents".
        Return Configuration.SoapTcpProtocol & Dns.GetHostName & ":" & Port.ToString(CultureInfo.InvariantCulture) & "/TeamMServerEvents"
    End Function

    Public Property IsConfigured() As Boolean Implements IClientProxy.IsConfigured
        Get
            Return m_IsConfigured
        End Get
        Protected Set(ByVal value As Boolean)
            m_IsConfigured = value
            ' Lowering the flag drops the configuration too, which is how Dispose leaves the proxy
            ' unusable until Configure runs again.
            If Not value Then m_Configuration = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Overridden method. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetHashCode() As Integer Implements IClientProxy.GetHashCode
        ' XORs the flag's hash with the configuration's and the receiver URI's hashes. Any
        ' exception is swallowed, and whatever value was computed so far is returned.
        Dim HashCode As Integer
        Try
            If IsConfigured Then
                HashCode = m_IsConfigured.GetHashCode
                If Configuration IsNot Nothing Then
                    HashCode = HashCode Xor Configuration.GetHashCode
                End If
                If m_EventReceiverUri IsNot Nothing Then
                    HashCode = HashCode Xor m_EventReceiverUri.GetHashCode
                End If
            Else
                ' Assigning Nothing to an Integer gives 0, so every unconfigured proxy hashes to
                ' 0.
                HashCode = Nothing
            End If
        Catch
        End Try

        Return HashCode
    End Function

    ''' <summary>
    ''' Overriden Equality
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim ProxySoap As SoapProxy
        Dim bAreEqual As Boolean

        Try
            ' Requires the exact SoapProxy type, so subclass instances never compare equal to it.
            If (obj IsNot Nothing) AndAlso (obj.GetType Is GetType(SoapProxy)) Then
                ProxySoap = DirectCast(obj, SoapProxy)
                ' Compares configuration, base equality, receiver URI and the identical
                ' EventReceiver instance. An exception here, such as from m_Configuration being
                ' Nothing on an unconfigured proxy, is caught and yields False.
                If (Me.IsConfigured = ProxySoap.IsConfigured) AndAlso _
                    (m_Configuration.Equals(ProxySoap.m_Configuration)) AndAlso _
                    (MyBase.Equals(ProxySoap)) AndAlso _
                    (Me.m_EventReceiverUri = ProxySoap.m_EventReceiverUri) AndAlso _
                    (Me.EventReceiver Is ProxySoap.EventReceiver) Then
                    bAreEqual = True
                End If
            End If
        Catch
        End Try
        Return bAreEqual
    End Function

#End Region

#Region "IDisposable implementation"

    ''' <summary>
    ''' For IDisposableImplementation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose, IClientProxy.Dispose
        ' If an async call is pending, Dispose(True) throws, and SuppressFinalize is not reached.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The IDisposable-derived implmementation method. 
    ''' Subclasses should override this method.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Refused while an async call is in flight. Otherwise it removes the receiver endpoint and
        ' then clears the configuration. A second Dispose skips the removal because IsConfigured
        ' is already False. The disposing argument does not change what is done.
        If Not IsInAsyncCall Then
            If IsConfigured Then
                If Configuration.ReceiveEvents Then
                    ' Rebuilds the endpoint from m_EventReceiverUri, the same string used when
                    ' ConfigureEventReceiver added it.
                    SoapReceivers.Remove(New EndpointReference(New Uri(m_EventReceiverUri)))
                End If
            End If
            IsConfigured = False
        Else
            Throw New TMServerEnablerException(ExHandler.GetString("NoDisposeInAsyncCall"))
        End If
    End Sub

#End Region

#Region "IClientProxy Events"

    Private Sub EventReceiver_Progress(ByVal sender As Object, ByVal e As ProgressEventArgs) Handles m_EventReceiver.Progress
        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "SoapProxy.EventReceiver_Progress received progress event from EventReceiver")
        ' Re-raises the receiver's event args unchanged, with this proxy replacing the receiver as
        ' sender.
        RaiseEvent Progress(Me, e)
    End Sub

    Private Sub EventReceiver_Completed(ByVal sender As Object, ByVal e As EventArgs) Handles m_EventReceiver.Completed
        ' Re-raises the receiver's Completed event with this proxy as sender.
        RaiseEvent Completed(Me, e)
    End Sub

#End Region

#Region "IClientProxy Status/Configuration properties"

    ''' <summary>
    ''' The setter is Protected, so only this class and subclasses move the flag. Outside code can
    ''' read it to learn whether a new call would be refused.
    ''' </summary>
    Public Property IsInAsyncCall() As Boolean Implements IClientProxy.IsInAsyncCall
        Get
            Return m_IsInAsyncCall
        End Get
        Protected Set(ByVal value As Boolean)
            m_IsInAsyncCall = value
        End Set
    End Property

#End Region

#Region "Private helper methods"

    Private Shared Sub ThrowProxyNotConfiguredException()
        ' Shared by CallService and ConfigureEnvelope, so both raise the same exception type and
        ' message.
        Throw New SoapProxyException(ExHandler.GetString("ProxyNotConfigured"))
    End Sub

#End Region

#Region "POG Read-only properties -> IClientProxy property implementations"

#Region "Event Receiver"

    Protected Property EventReceiver() As EventReceiver
        Get
            Return m_EventReceiver
        End Get
        Set(ByVal value As EventReceiver)
            ' Writing the WithEvents field here is what moves the Handles clauses to the new
            ' receiver.
            m_EventReceiver = value
        End Set
    End Property

#End Region

    Public ReadOnly Property Id() As String Implements IClientProxy.Id
        Get
            ' The Id is the hash code as invariant text: "0" for an unconfigured proxy, and it
            ' changes whenever the configuration or receiver URI changes.
            Return GetHashCode.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property IsForReading() As Boolean Implements IClientProxy.IsForReading
        Get
            If IsConfigured Then
                ' Any nonzero Read bits in AllowedOperations give True. Asking an unconfigured
                ' proxy throws instead of returning False.
                Return CBool((Configuration.AllowedOperations And ProxyOperations.Read))
            Else
                Throw New InvalidOperationException(My.Resources.Exceptions.ProxyMustBeConfigured)
            End If
        End Get
    End Property

    Public ReadOnly Property IsForWriting() As Boolean Implements IClientProxy.IsForWriting
        Get
            If IsConfigured Then
                ' Applies the same rule as IsForReading, using the Write bits.
                Return CBool((Configuration.AllowedOperations And ProxyOperations.Write))
            Else
                Throw New InvalidOperationException(My.Resources.Exceptions.ProxyMustBeConfigured)
            End If
        End Get
    End Property

#End Region

End Class
