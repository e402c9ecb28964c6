Imports System
Imports System.Threading.Thread
Imports System.Net.Sockets
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging
Imports Zendaren.Components.Tracing
'EXPERIMENTAL: Begin
Imports System.Runtime.Remoting.Channels.Tcp
'EXPERIMENTAL: End

Public Class BinaryTcpProxy : Inherits BaseProxy : Implements IDisposable
    '"Interface" in charge of holding the actual proxy
    Protected m_MyService As Dranoto.TMServer.Design.IService

#Region "Individual Instance Data"
    'This channel will be part of the BinaryTcpProxy (not System level) to allow for
    'more than one server per client
    Private m_TcpChannel As TcpChannel
    'Because we are not using a binary server as the factory, we must also fake
    '  the available languages and terminology attributes, as these cache values
    '  will not work (they don't exist, so we must fake them
    Protected m_ServerAvailableLanguages As Dranoto.TMServer.Base.Language()
    ''' <summary>
    ''' Cache for the server's terminology attribute types, filled by GetTerminologyAttributeTypes
    ''' on the first request or when forced. Like m_ServerAvailableLanguages it belongs to this
    ''' proxy instance, so proxies to different servers keep separate values. Nothing means not
    ''' fetched yet.
    ''' </summary>
    Protected m_ServerTerminologyAttributeTypes As Dranoto.TMServer.Base.TerminologyAttributeTypeDictionary
#End Region

#Region "Constants"
    'The name of the binary channel
    Private Const m_ChannelName As String = "TeamMServerTcpChannel"

#End Region

#Region "Interface Implementation"

#Region "Methods"

    ''' <summary>
    ''' Every synchronous wrapper first passes its operation kind to CheckStatusForCall and only
    ''' then forwards to m_MyService. A failed check therefore stops the call before any remote
    ''' traffic. m_MyService is only assigned by a successful Configure.
    ''' </summary>
    Public Overrides Function AddTranslationPair(ByVal TranslationPair As Base.TranslationPair) As Base.MemoryResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.AddTranslationPair(TranslationPair)
    End Function

    ''' <summary>
    ''' This is the one wrapper that traces around the remote call. The bare Throw in the Catch
    ''' rethrows the same exception with its stack intact, so callers see exactly what the service
    ''' raised, and it is also logged.
    ''' </summary>
    Public Overrides Function AddTranslationPairs(ByVal Pairs As Base.ProjectTranslationPairs) As Base.AddPairsResult
        CheckStatusForCall(ProxyOperations.Write)
        Dim result As Base.AddPairsResult = Nothing
        ' The message is built before Trace runs, so Pairs.ToString is always evaluated. A Nothing
        ' Pairs raises NullReferenceException here, before the service is called.
        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "About to call AddTranslationPairs on binary TCP service." & Environment.NewLine & "ProjectTranslationPairs: " & Environment.NewLine & Pairs.ToString)
        Try
            result = m_MyService.AddTranslationPairs(Pairs)
            Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Completed call to AddTranslationPairs on binary TCP service without errors.")
        Catch ex As Exception
            Tracing.Instance.Trace(Tracing.ts.TraceError, "Error while trying to AddTranslationPairs (binary TCP): " & Environment.NewLine & ex.Message & Environment.NewLine & "Stack trace: " & Environment.NewLine & ex.StackTrace)
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' GetScoringValues, IsAlive, the language and attribute-type lookups and
    ''' RequestFloatingLicense pass ProxyOperations.None. Queries pass Read and every modifying call
    ''' passes Write.
    ''' </summary>
    Public Overrides Function GetScoringValues() As Base.ScoringValues
        CheckStatusForCall(ProxyOperations.None)
        Return m_MyService.GetScoringValues()
    End Function

    Public Overrides Function IsAlive() As Boolean
        CheckStatusForCall(ProxyOperations.None)
        Return m_MyService.IsAlive()
    End Function

    Public Overrides Function Lookup(ByVal LookupInfo As Base.LookupInfo) As Base.LookupResult
        CheckStatusForCall(ProxyOperations.Read)
        Return m_MyService.Lookup(LookupInfo)
    End Function

    Public Overrides Function Scan(ByVal ScanInfo As Base.ScanInfo) As Base.ScanResult
        CheckStatusForCall(ProxyOperations.Read)
        Return m_MyService.Scan(ScanInfo)
    End Function

    Public Overrides Function DeleteSentence(ByVal Sentence As Base.SentenceInfo) As Base.MemoryResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.DeleteSentence(Sentence)
    End Function

    Public Overrides Function UpdateSentence(ByVal Sentence As Base.SentenceInfo) As Base.MemoryResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.UpdateSentence(Sentence)
    End Function

    Public Overrides Function AddTerminology(ByVal Pair As Base.TerminologyPair) As Base.TerminologyResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.AddTerminology(Pair)
    End Function

    ''' <summary>
    ''' Any exception from the remote DeleteRelation first hits Debugger.Break and is then rethrown
    ''' unchanged. The empty Finally adds nothing.
    ''' </summary>
    Public Overrides Function DeleteRelation(ByVal Relation As Base.RelationInfo) As Base.TerminologyResult
        CheckStatusForCall(ProxyOperations.Write)
        Try
            Return m_MyService.DeleteRelation(Relation)
        Catch ex As Exception
            System.Diagnostics.Debugger.Break()
            Throw
        Finally
        End Try
    End Function

    Public Overrides Function UpdateLemma(ByVal Lemma As Base.LemmaInfo) As Base.TerminologyResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.UpdateLemma(Lemma)
    End Function

    ''' <summary>
    ''' The first call fetches the languages; later calls return the cached array itself without a
    ''' remote call. ForceUpdate both bypasses the cache and is passed on to the server. Example:
    ''' calls with False, False, then True make two remote calls, and the third replaces the cache.
    ''' An empty array stays cached, because only Nothing triggers a refetch.
    ''' </summary>
    Public Overrides Function GetAvailableLanguages(ByVal ForceUpdate As Boolean) As Base.Language()
        CheckStatusForCall(ProxyOperations.None)
        If ForceUpdate OrElse m_ServerAvailableLanguages Is Nothing Then
            m_ServerAvailableLanguages = m_MyService.GetAvailableLanguages(ForceUpdate)
        End If
        Return m_ServerAvailableLanguages
    End Function

    ''' <summary>
    ''' Same caching rule as GetAvailableLanguages: only ForceUpdate or a Nothing cache reaches the
    ''' server, and the returned dictionary is the cached object.
    ''' </summary>
    Public Overrides Function GetTerminologyAttributeTypes(ByVal ForceUpdate As Boolean) As Base.TerminologyAttributeTypeDictionary
        CheckStatusForCall(ProxyOperations.None)
        If ForceUpdate OrElse m_ServerTerminologyAttributeTypes Is Nothing Then
            m_ServerTerminologyAttributeTypes = m_MyService.GetTerminologyAttributeTypes(ForceUpdate)
        End If
        Return m_ServerTerminologyAttributeTypes
    End Function

    Public Overrides Function BatchScan(ByVal BatchScanInfo As Base.BatchScanInfo) As Base.BatchScanResult
        CheckStatusForCall(ProxyOperations.Read)
        Return m_MyService.BatchScan(BatchScanInfo)
    End Function

    Public Overrides Function BatchLookup(ByVal BatchLookupInfo As Base.BatchLookupInfo) As Base.BatchLookupResult
        CheckStatusForCall(ProxyOperations.Read)
        Return m_MyService.BatchLookup(BatchLookupInfo)
    End Function

    ''' <summary>
    ''' License requests pass ProxyOperations.None, so they are checked like status queries rather
    ''' than reads or writes.
    ''' </summary>
    Public Overrides Function RequestFloatingLicense(ByVal FloatingLicenseInfo As Base.FloatingLicenseInfo) As Base.FloatingLicenseResult
        CheckStatusForCall(ProxyOperations.None)
        Return m_MyService.RequestFloatingLicense(FloatingLicenseInfo)
    End Function

    Public Overrides Function UpdateProject(ByVal ProjectInfo As Base.ProjectInfo) As Base.ProjectResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.UpdateProject(ProjectInfo)
    End Function

    Public Overrides Function AutoSearch(ByVal AutoSearchInfo As Base.AutoSearchInfo) As Base.AutoSearchResult
        CheckStatusForCall(ProxyOperations.Read)
        Return m_MyService.AutoSearch(AutoSearchInfo)
    End Function

    Public Overrides Function UpdateProjectPackage(ByVal ProjectPackageInfo As Base.ProjectPackageInfo) As Base.ProjectPackageResult
        CheckStatusForCall(ProxyOperations.Write)
        Return m_MyService.UpdateProjectPackage(ProjectPackageInfo)
    End Function

    'Asynchronous version of:  AddTranslationPair, AddTranslationPairs, Lookup, 
    '  Scan, DeleteSentence, UpdateSentence, AddTerminology, DeleteRelation,
    '  UpdateLemma

    Private Function BeginAsyncCall(ByVal Info As Object, ByVal Callback As System.AsyncCallback, ByVal State As AsyncCallState, ByVal ProxyOperation As ProxyOperations, Optional ByVal IsDelete As Boolean = False) As System.IAsyncResult
        ' Every Begin method routes through here. The argument's runtime type picks which service
        ' method runs on a delegate's BeginInvoke, so the call executes on a thread-pool thread
        ' while the caller continues.
        Dim result As IAsyncResult = Nothing
        ' The status check runs before IsInAsyncCall is set, so a rejected call never marks the
        ' proxy as busy.
        CheckStatusForCall(ProxyOperation)
        ' The flag is set before the call starts, so a callback that calls End at once clears it.
        IsInAsyncCall = True
        ' Matching uses exact runtime types (GetType Is), so an instance of a type derived from
        ' one of these falls through to NotSupportedException. Info must not be Nothing, since
        ' GetType is called on it.
        If Info.GetType Is GetType(Base.TranslationPair) Then
            Dim d = New AddTranslationPairDelegate(AddressOf m_MyService.AddTranslationPair)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.ScanInfo) Then
            Dim d = New ScanDelegate(AddressOf m_MyService.Scan)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.RelationInfo) Then
            Dim d = New DeleteRelationDelegate(AddressOf m_MyService.DeleteRelation)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.LemmaInfo) Then
            Dim d = New UpdateLemmaDelegate(AddressOf m_MyService.UpdateLemma)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.ProjectTranslationPairs) Then
            Dim d = New AddTranslationPairsDelegate(AddressOf m_MyService.AddTranslationPairs)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.LookupInfo) Then
            Dim d = New LookupDelegate(AddressOf m_MyService.Lookup)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.TerminologyPair) Then
            Dim d = New AddTerminologyDelegate(AddressOf m_MyService.AddTerminology)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.SentenceInfo) Then
            ' SentenceInfo is the only type shared by two operations, so IsDelete picks between
            ' DeleteSentence and UpdateSentence. Only BeginDeleteSentence passes True.
            Dim myInfo As Base.SentenceInfo = CType(Info, Base.SentenceInfo)
            If IsDelete Then
                Dim d = New DeleteSentenceDelegate(AddressOf m_MyService.DeleteSentence)
                result = d.BeginInvoke(myInfo, Callback, State)
            Else
                Dim d = New UpdateSentenceDelegate(AddressOf m_MyService.UpdateSentence)
                result = d.BeginInvoke(myInfo, Callback, State)
            End If
        ElseIf Info.GetType Is GetType(Base.BatchScanInfo) Then
            Dim d = New BatchScanDelegate(AddressOf m_MyService.BatchScan)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.BatchLookupInfo) Then
            Dim d = New BatchLookupDelegate(AddressOf m_MyService.BatchLookup)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.ProjectInfo) Then
            Dim d = New UpdateProjectDelegate(AddressOf m_MyService.UpdateProject)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.AutoSearchInfo) Then
            Dim d = New AutoSearchDelegate(AddressOf m_MyService.AutoSearch)
            result = d.BeginInvoke(Info, Callback, State)
        ElseIf Info.GetType Is GetType(Base.ProjectPackageInfo) Then
            Dim d = New UpdateProjectPackageDelegate(AddressOf m_MyService.UpdateProjectPackage)
            result = d.BeginInvoke(Info, Callback, State)
        Else
            ' The flag is cleared before throwing, so an unsupported argument type does not leave
            ' the proxy looking busy and blocking Dispose.
            IsInAsyncCall = False
            Throw New NotSupportedException(ExHandler.GetString("BinaryTcpUnknownType"))
        End If
        ' The returned value is the delegate's AsyncResult. The End methods rely on this to
        ' recover the delegate through AsyncDelegate and call EndInvoke on it.
        Return result
    End Function

    ''' <summary>
    ''' Each Begin method only supplies its argument and operation kind to BeginAsyncCall. The
    ''' caller must pass the returned IAsyncResult to the matching End method to get the result and
    ''' clear IsInAsyncCall.
    ''' </summary>
    Public Overrides Function BeginAddTranslationPair(ByVal TranslationPair As Base.TranslationPair, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(TranslationPair, Callback, State, ProxyOperations.Write)
    End Function

    ''' <summary>
    ''' All End methods follow one pattern: reject Nothing, clear IsInAsyncCall, cast the result
    ''' back to the delegate type created in BeginAsyncCall, then EndInvoke. EndInvoke blocks until
    ''' the call finishes and returns its value or rethrows the service's exception. An ar from a
    ''' different Begin method fails the cast with InvalidCastException.
    ''' </summary>
    Public Overrides Function EndAddTranslationPair(ByVal ar As System.IAsyncResult) As Base.MemoryResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        ' IsInAsyncCall is a single flag, not a count, so ending any one of several overlapping
        ' calls clears it.
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, AddTranslationPairDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginAddTranslationPairs(ByVal Pairs As Base.ProjectTranslationPairs, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(Pairs, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndAddTranslationPairs(ByVal ar As System.IAsyncResult) As Base.AddPairsResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, AddTranslationPairsDelegate)
        Return d.EndInvoke(ar)
    End Function

    ''' <summary>
    ''' Lookup is a Read operation. Its End method must be given this exact IAsyncResult, because
    ''' the LookupDelegate is recovered from it.
    ''' </summary>
    Public Overrides Function BeginLookup(ByVal LookupInfo As Base.LookupInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(LookupInfo, Callback, State, ProxyOperations.Read)
    End Function

    Public Overrides Function EndLookup(ByVal ar As System.IAsyncResult) As Base.LookupResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, LookupDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginScan(ByVal ScanInfo As Base.ScanInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(ScanInfo, Callback, State, ProxyOperations.Read)
    End Function

    Public Overrides Function EndScan(ByVal ar As System.IAsyncResult) As Base.ScanResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, ScanDelegate)
        Return d.EndInvoke(ar)
    End Function

    ''' <summary>
    ''' Only this Begin method checks its argument for Nothing itself. It then blanks NewSentence on
    ''' the caller's own SentenceInfo before the call is dispatched.
    ''' </summary>
    Public Overrides Function BeginDeleteSentence(ByVal sentence As Base.SentenceInfo, ByVal callback As System.AsyncCallback, ByVal state As AsyncCallState) As System.IAsyncResult
        If sentence Is Nothing Then Throw New ArgumentNullException("sentence")
        sentence.NewSentence = ""
        ' IsDelete is True here, so BeginAsyncCall binds DeleteSentence instead of UpdateSentence
        ' for the shared SentenceInfo type.
        Return BeginAsyncCall(sentence, callback, state, ProxyOperations.Write, True)
    End Function

    Public Overrides Function EndDeleteSentence(ByVal ar As System.IAsyncResult) As Base.MemoryResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, DeleteSentenceDelegate)
        Return d.EndInvoke(ar)
    End Function

    ''' <summary>
    ''' IsDelete keeps its default False, so this SentenceInfo goes to UpdateSentence with
    ''' NewSentence untouched.
    ''' </summary>
    Public Overrides Function BeginUpdateSentence(ByVal Sentence As Base.SentenceInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(Sentence, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndUpdateSentence(ByVal ar As System.IAsyncResult) As Base.MemoryResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, UpdateSentenceDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginAddTerminology(ByVal Pair As Base.TerminologyPair, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(Pair, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndAddTerminology(ByVal ar As System.IAsyncResult) As Base.TerminologyResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, AddTerminologyDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginDeleteRelation(ByVal Relation As Base.RelationInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(Relation, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndDeleteRelation(ByVal ar As System.IAsyncResult) As Base.TerminologyResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, DeleteRelationDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginUpdateLemma(ByVal Lemma As Base.LemmaInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(Lemma, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndUpdateLemma(ByVal ar As System.IAsyncResult) As Base.TerminologyResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        ' Here the delegate is cast before the flag is cleared. A mismatched ar therefore throws
        ' while IsInAsyncCall is still True, unlike the other End methods.
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, UpdateLemmaDelegate)
        IsInAsyncCall = False
        Return d.EndInvoke(ar)
    End Function

    ''' <summary>
    ''' Batch scans and lookups are Read operations and follow the same Begin/End pairing as the
    ''' single versions.
    ''' </summary>
    Public Overrides Function BeginBatchScan(ByVal BatchScanInfo As Base.BatchScanInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(BatchScanInfo, Callback, State, ProxyOperations.Read)
    End Function

    Public Overrides Function EndBatchScan(ByVal ar As System.IAsyncResult) As Base.BatchScanResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, BatchScanDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginBatchLookup(ByVal BatchLookupInfo As Base.BatchLookupInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(BatchLookupInfo, Callback, State, ProxyOperations.Read)
    End Function

    Public Overrides Function EndBatchLookup(ByVal ar As System.IAsyncResult) As Base.BatchLookupResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, BatchLookupDelegate)
        Return d.EndInvoke(ar)
    End Function

    Public Overrides Function BeginUpdateProject(ByVal ProjectInfo As Base.ProjectInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(ProjectInfo, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndUpdateProject(ByVal ar As System.IAsyncResult) As Base.ProjectResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, UpdateProjectDelegate)
        Return d.EndInvoke(ar)
    End Function

    ''' <summary>
    ''' AutoSearch is dispatched as a Read, through the AutoSearchDelegate bound in BeginAsyncCall.
    ''' </summary>
    Public Overrides Function BeginAutoSearch(ByVal AutoSearchInfo As Base.AutoSearchInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(AutoSearchInfo, Callback, State, ProxyOperations.Read)
    End Function

    Public Overrides Function EndAutoSearch(ByVal ar As System.IAsyncResult) As Base.AutoSearchResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, AutoSearchDelegate)
        Return d.EndInvoke(ar)
    End Function

    ''' <summary>
    ''' Project package updates are Write operations and need EndUpdateProjectPackage to collect the
    ''' ProjectPackageResult.
    ''' </summary>
    Public Overrides Function BeginUpdateProjectPackage(ByVal ProjectPackageInfo As Base.ProjectPackageInfo, ByVal Callback As AsyncCallback, ByVal State As AsyncCallState) As System.IAsyncResult
        Return BeginAsyncCall(ProjectPackageInfo, Callback, State, ProxyOperations.Write)
    End Function

    Public Overrides Function EndUpdateProjectPackage(ByVal ar As System.IAsyncResult) As Base.ProjectPackageResult
        If ar Is Nothing Then Throw New ArgumentNullException("ar")
        IsInAsyncCall = False
        Dim d = CType(CType(ar, AsyncResult).AsyncDelegate, UpdateProjectPackageDelegate)
        Return d.EndInvoke(ar)
    End Function


#End Region

#Region "Properties"

#End Region
#End Region

    ''' <summary>
    ''' Configuration goes through three checks in order: binary TCP type, then validity, then
    ''' whether this instance is already configured. The first successful pass registers the
    ''' remoting plumbing. Every pass asks the server factory for a fresh service object using the
    ''' configuration's credentials.
    ''' </summary>
    Public Overrides Sub Configure(ByVal myConfiguration As ProxyConfiguration)
        If myConfiguration Is Nothing Then Throw New ArgumentNullException("myConfiguration")
        If myConfiguration.IsBinaryTcp Then
            If myConfiguration.IsValid Then
                ' On reconfiguration the channel and client type are already registered, so only
                ' the current service is dropped and a new one is requested with the new settings.
                If Not IsConfigured Then
                    'Setup the tcp channel (only if already not registered... in another instance
                    '  or maybe something else has already done it)
                    If Not IsTcpChannelConfigured() Then
                        ' Registering two channels with the same name in one AppDomain fails,
                        ' which is why the name check above runs first.
                        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Setting up TCP channel")
                        Dim myProps As New Hashtable()
                        ' GetNextAvailableTcpPort returns 0. For a TcpChannel, port 0 lets the
                        ' system choose any free port for the listening side.
                        myProps.Add("port", GetNextAvailableTcpPort)
                        myProps.Add("name", m_ChannelName)
                        ' Passing Nothing for both sink providers gives the channel its default
                        ' binary formatter.
                        m_TcpChannel = New Tcp.TcpChannel(myProps, Nothing, Nothing)
                        ' The False argument registers the channel without requiring transport
                        ' security.
                        ChannelServices.RegisterChannel(m_TcpChannel, False)
                        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Finished setting up TCP channel")
                    End If
                    Dim checkConfiguration As Runtime.Remoting.WellKnownClientTypeEntry
                    ' Client-type registration is AppDomain-wide, so it happens once. A later
                    ' proxy with a different DestinationUri keeps the first entry. The factory
                    ' below is reached through its own explicit URL either way.
                    checkConfiguration = Runtime.Remoting.RemotingConfiguration.IsWellKnownClientType(GetType(Design.IBinaryTcpServiceFactory))
                    If checkConfiguration Is Nothing Then
                        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Adding WellKnownClientType IBinaryTcpServiceFactory")
                        Runtime.Remoting.RemotingConfiguration.RegisterWellKnownClientType(GetType(Design.IBinaryTcpServiceFactory), myConfiguration.DestinationUri)
                    End If
                Else
                    ' Clearing the old service first means a failed reconnect leaves no stale
                    ' service from the previous configuration.
                    m_MyService = Nothing
                End If
                ' The factory is requested as IService and cast to IBinaryTcpServiceFactory, at
                ' DestinationUri with "/BinaryTcpServiceFactory" appended.
                Dim myFactory As Design.IBinaryTcpServiceFactory = CType(Activator.GetObject(GetType(Dranoto.TMServer.Design.IService), myConfiguration.DestinationUri & "/BinaryTcpServiceFactory"), Design.IBinaryTcpServiceFactory)
                If myFactory IsNot Nothing Then
                    Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Creating remoting instance of Engine")
                    Try
                        ' Configuration and IsConfigured are only updated when the factory returns
                        ' a non-Nothing service. A failed attempt leaves the earlier Configuration
                        ' in place.
                        m_MyService = myFactory.CreateRemoteInstance(myConfiguration.STRUsername, myConfiguration.STRPassword)
                        Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Remote Engine instance created")
                        If m_MyService IsNot Nothing Then
                            Configuration = myConfiguration
                            IsConfigured = True
                        Else
                            Tracing.Instance.Trace(Tracing.ts.TraceError, "Remote Engine instance could not be created")
                            ' This Throw is inside the Try, so the Catch below also logs it and
                            ' rethrows it.
                            Throw New ProxyConfigurationException(My.Resources.Exceptions.BinaryProxyNotCreated)
                        End If
                    Catch ex As Exception
                        ' The top exception is logged with its type and stack trace, then each
                        ' InnerException message is logged in turn. For example, an outer error
                        ' wrapping one inner error produces two trace lines.
                        Tracing.Instance.Trace(Tracing.ts.TraceError, ex.Message & Environment.NewLine & ex.GetType.ToString & Environment.NewLine & ex.StackTrace)
                        Dim myex As Exception = ex.InnerException
                        Do Until myex Is Nothing
                            Tracing.Instance.Trace(Tracing.ts.TraceError, myex.Message)
                            myex = myex.InnerException
                        Loop
                        ' A service assigned before the failure is logged by type and cleared, so
                        ' m_MyService is always Nothing after this path rethrows.
                        If Not m_MyService Is Nothing Then
                            Tracing.Instance.Trace(Tracing.ts.TraceError, m_MyService.GetType.ToString)
                            m_MyService = Nothing
                        End If
                        Throw
                    End Try
                Else
                    Throw New ProxyConfigurationException(My.Resources.Exceptions.BinaryProxyFactoryNotCreated)
                End If
            Else
                ' A binary TCP configuration that fails IsValid is rejected here, before any
                ' channel or remote object is touched.
                Throw New BinaryTcpProxyException(ExHandler.GetString("InvalidProxyConfig"))
            End If
        Else
            Throw New BinaryTcpProxyException(ExHandler.GetString("InvalidProxyConfigForType"))
        End If
    End Sub

    ''' <summary>
    ''' The registered channels are scanned by name, stopping at the first match; an empty list
    ''' gives False. Any channel with this fixed name counts, including one registered by another
    ''' instance. In that case this instance never assigns m_TcpChannel.
    ''' </summary>
    Private Function IsTcpChannelConfigured() As Boolean
        Dim result As Boolean = False
        Dim index As Integer
        Dim channelArray() As IChannel = ChannelServices.RegisteredChannels
        While (Not result AndAlso index < channelArray.Length)
            If (channelArray(index).ChannelName = m_ChannelName) Then
                result = True
            End If
            index += 1
        End While
        Return result
    End Function

    ''' <summary>
    ''' Always returns 0, which Configure uses as the channel's port setting.
    ''' </summary>
    Private Shared Function GetNextAvailableTcpPort() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' The constructor connects immediately through Configure, so constructing a proxy fails with
    ''' whatever Configure throws.
    ''' </summary>
    Public Sub New(ByVal NewConfiguration As ProxyConfiguration)
        If NewConfiguration Is Nothing Then Throw New ArgumentNullException("NewConfiguration")
        If NewConfiguration.IsValid Then
            ' ApplicationName is AppDomain-wide, so it is only set when no other code has set it
            ' first.
            If Runtime.Remoting.RemotingConfiguration.ApplicationName Is Nothing Then
                Runtime.Remoting.RemotingConfiguration.ApplicationName = "TMServerEnabler"
            End If
            Configure(NewConfiguration)
        Else
            Throw New SoapProxyException(ExHandler.GetString("InvalidProxyConfig"))
        End If
    End Sub

#Region "IDisposable Support"
    ' IDisposable
    Public Overrides Sub Dispose() Implements IDisposable.Dispose
        ' Finalization is suppressed after Dispose(True) returns. If Dispose throws because a call
        ' is pending, SuppressFinalize is not reached.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Disposal is refused while IsInAsyncCall is set. Otherwise the service is dropped and the
        ' named channel is unregistered, which affects every proxy in this AppDomain sharing it.
        ' Errors while unregistering are swallowed, so IsConfigured is still cleared.
        If Not IsInAsyncCall Then
            m_MyService = Nothing
            Try
                If IsTcpChannelConfigured() Then
                    ChannelServices.UnregisterChannel(m_TcpChannel)
                End If
            Catch
            End Try
            IsConfigured = False
        Else
            Throw New TMServerEnablerException(ExHandler.GetString("NoDisposeInAsyncCall"))
        End If

    End Sub

    ''' <summary>
    ''' The hash uses the base fields m_IsConfigured and m_Configuration. A Boolean hashes to 1 for
    ''' True and 0 for False, so an unconfigured proxy with no configuration hashes to 0. A
    ''' configured one XORs 1 with its configuration's hash.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim result As Integer = m_IsConfigured.GetHashCode
        If m_Configuration IsNot Nothing Then
            result = result Xor m_Configuration.GetHashCode
        End If
        Return result
    End Function

#End Region

#Region "Class Specific Delegates"

    'Add TranslationPair
    Private Delegate Function AddTranslationPairDelegate(ByVal TranslationPair As Base.TranslationPair) As Base.MemoryResult

    ''' <summary>
    ''' Each delegate mirrors one IService method so AddressOf can bind it and BeginInvoke and
    ''' EndInvoke exist. Its type must match both where BeginAsyncCall creates it and where the End
    ''' method casts AsyncDelegate back.
    ''' </summary>
    Private Delegate Function AddTranslationPairsDelegate(ByVal Pairs As Base.ProjectTranslationPairs) As Base.AddPairsResult

    'Lookup
    Private Delegate Function LookupDelegate(ByVal LookupInfo As Base.LookupInfo) As Base.LookupResult

    'Scan
    Private Delegate Function ScanDelegate(ByVal ScanInfo As Base.ScanInfo) As Base.ScanResult

    ''' <summary>
    ''' DeleteSentence and UpdateSentence share a signature but need separate delegate types,
    ''' because their End methods tell the calls apart only by the delegate type they cast to.
    ''' </summary>
    Private Delegate Function DeleteSentenceDelegate(ByVal Sentence As Base.SentenceInfo) As Base.MemoryResult

    Private Delegate Function UpdateSentenceDelegate(ByVal Sentence As Base.SentenceInfo) As Base.MemoryResult

    Private Delegate Function AddTerminologyDelegate(ByVal Pair As Base.TerminologyPair) As Base.TerminologyResult

    'Delete relation
    Private Delegate Function DeleteRelationDelegate(ByVal Relation As Base.RelationInfo) As Base.TerminologyResult

    'Update Lemma
    Private Delegate Function UpdateLemmaDelegate(ByVal Lemma As Base.LemmaInfo) As Base.TerminologyResult

    ''' <summary>
    ''' As with the other delegates, renaming or changing this signature requires the matching
    ''' change in BeginAsyncCall and in EndBatchScan.
    ''' </summary>
    Private Delegate Function BatchScanDelegate(ByVal BatchScanInfo As Base.BatchScanInfo) As Base.BatchScanResult

    Private Delegate Function BatchLookupDelegate(ByVal BatchLookupInfo As Base.BatchLookupInfo) As Base.BatchLookupResult

    Private Delegate Function UpdateProjectDelegate(ByVal ProjectInfo As Base.ProjectInfo) As Base.ProjectResult

    Private Delegate Function UpdateProjectPackageDelegate(ByVal ProjectPackageInfo As Base.ProjectPackageInfo) As Base.ProjectPackageResult

    Private Delegate Function AutoSearchDelegate(ByVal AutoSearchInfo As Base.AutoSearchInfo) As Base.AutoSearchResult

#End Region


End Class
