''' <summary>
''' Abstract base for client proxies that carry translation-memory, terminology, project and
''' licensing requests to a server. It declares every IClientProxy operation as MustOverride and
''' keeps only the shared status that decides whether a call may start. Each operation has a
''' synchronous method, and many also have a Begin/End pair: Begin takes an AsyncCallback and an
''' AsyncCallState, and End takes the IAsyncResult that Begin returned. The shared state is three
''' protected fields (configuration, configured flag, pending-async flag), which derived classes
''' change through protected setters or directly. CheckStatusForCall reads all three and throws
''' unless the proxy is configured, idle and allowed the requested access level.
''' </summary>
Public MustInherit Class BaseProxy
    Implements Dranoto.TMServer.Client.IClientProxy
#Region " Member variables "
    ''' <summary>
    ''' The configuration object for this proxy.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_Configuration As ProxyConfiguration
    ''' <summary>
    ''' True if the proxy is currently handling an asynchronous call.
    ''' Since all call are asynchronous, only one call per for Proxy instance call can be pending at a time.
    ''' </summary>
    ''' <remarks>Marked as protected to allow derived classes to hide it as necessary.</remarks>
    Protected m_IsInAsyncCall As Boolean
    ''' <summary>
    ''' True if the configuration object was set and the proxy has all the necessary information
    ''' to contact the server.
    ''' </summary>
    ''' <remarks>Marked as protected to allow derived classes to hide it as necessary.</remarks>
    Protected m_IsConfigured As Boolean
#End Region
#Region " Interface events implementation "
    ''' <summary>
    ''' Visual Basic allows RaiseEvent only inside the declaring class, and the shown base code has
    ''' no RaiseEvent for this event or for Progress, so derived proxies cannot raise either one
    ''' directly.
    ''' </summary>
    Public Event Completed As Dranoto.TMServer.Client.IClientProxy.CompletedEventHandler Implements Dranoto.TMServer.Client.IClientProxy.Completed
    ''' <summary>
    ''' Declared with the interface's ProgressEventHandler delegate, so handlers get whatever
    ''' arguments that delegate defines.
    ''' </summary>
    Public Event Progress As Dranoto.TMServer.Client.IClientProxy.ProgressEventHandler Implements Dranoto.TMServer.Client.IClientProxy.Progress
#End Region
#Region " Interface methods implementation "
    ''' <summary>
    ''' Begin methods return an IAsyncResult whose AsyncState is the AsyncCallState passed in, and
    ''' the matching End method receives that same IAsyncResult. The base class records no pending
    ''' call, so an override has to set IsInAsyncCall itself if CheckStatusForCall is to block a
    ''' second call while one is outstanding.
    ''' </summary>
    Public MustOverride Function BeginAddTranslationPair(ByVal TranslationPair As Dranoto.TMServer.Base.TranslationPair, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginAddTranslationPair
    Public MustOverride Function BeginAddTranslationPairs(ByVal Pairs As Dranoto.TMServer.Base.ProjectTranslationPairs, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginAddTranslationPairs
    Public MustOverride Function BeginLookup(ByVal LookupInfo As Dranoto.TMServer.Base.LookupInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginLookup
    Public MustOverride Function BeginScan(ByVal ScanInfo As Dranoto.TMServer.Base.ScanInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginScan
    ''' <summary>
    ''' The base class never sets IsConfigured to True or assigns Configuration, so an override must
    ''' do both. If it sets only the flag, CheckStatusForCall passes its first test and then fails
    ''' with a null reference when it reads Configuration.AllowedOperations.
    ''' </summary>
    Public MustOverride Sub Configure(ByVal MyConfiguration As Dranoto.TMServer.Client.ProxyConfiguration) Implements Dranoto.TMServer.Client.IClientProxy.Configure
    ''' <summary>
    ''' Implements Dispose through IClientProxy; what gets released is left entirely to the derived
    ''' proxy.
    ''' </summary>
    Public MustOverride Sub Dispose() Implements Dranoto.TMServer.Client.IClientProxy.Dispose
    ''' <summary>
    ''' End methods take the IAsyncResult returned by the matching Begin method and produce that
    ''' operation's typed result.
    ''' </summary>
    Public MustOverride Function EndAddTranslationPair(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.MemoryResult Implements Dranoto.TMServer.Client.IClientProxy.EndAddTranslationPair
    Public MustOverride Function EndAddTranslationPairs(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.AddPairsResult Implements Dranoto.TMServer.Client.IClientProxy.EndAddTranslationPairs
    Public MustOverride Function EndLookup(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.LookupResult Implements Dranoto.TMServer.Client.IClientProxy.EndLookup
    Public MustOverride Function EndScan(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.ScanResult Implements Dranoto.TMServer.Client.IClientProxy.EndScan
    ''' <summary>
    ''' Synchronous counterpart of the Begin/End pair above; it returns the same MemoryResult type
    ''' that EndAddTranslationPair returns.
    ''' </summary>
    Public MustOverride Function AddTranslationPair(ByVal TranslationPair As Dranoto.TMServer.Base.TranslationPair) As Dranoto.TMServer.Base.MemoryResult Implements Dranoto.TMServer.Client.IClientProxy.AddTranslationPair
    Public MustOverride Function AddTranslationPairs(ByVal Pairs As Dranoto.TMServer.Base.ProjectTranslationPairs) As Dranoto.TMServer.Base.AddPairsResult Implements Dranoto.TMServer.Client.IClientProxy.AddTranslationPairs
    ''' <summary>
    ''' One of several operations with no Begin/End pair, along with IsAlive,
    ''' RequestFloatingLicense, GetAvailableLanguages and GetTerminologyAttributeTypes.
    ''' </summary>
    Public MustOverride Function GetScoringValues() As Dranoto.TMServer.Base.ScoringValues Implements Dranoto.TMServer.Client.IClientProxy.GetScoringValues
    Public MustOverride Function IsAlive() As Boolean Implements Dranoto.TMServer.Client.IClientProxy.IsAlive
    Public MustOverride Function Lookup(ByVal LookupInfo As Dranoto.TMServer.Base.LookupInfo) As Dranoto.TMServer.Base.LookupResult Implements Dranoto.TMServer.Client.IClientProxy.Lookup
    Public MustOverride Function Scan(ByVal ScanInfo As Dranoto.TMServer.Base.ScanInfo) As Dranoto.TMServer.Base.ScanResult Implements Dranoto.TMServer.Client.IClientProxy.Scan
    Public MustOverride Function DeleteSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo) As Dranoto.TMServer.Base.MemoryResult Implements Dranoto.TMServer.Client.IClientProxy.DeleteSentence
    Public MustOverride Function UpdateSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo) As Dranoto.TMServer.Base.MemoryResult Implements Dranoto.TMServer.Client.IClientProxy.UpdateSentence
    Public MustOverride Function BeginDeleteSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginDeleteSentence
    Public MustOverride Function BeginUpdateSentence(ByVal Sentence As Dranoto.TMServer.Base.SentenceInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginUpdateSentence
    Public MustOverride Function EndDeleteSentence(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.MemoryResult Implements Dranoto.TMServer.Client.IClientProxy.EndDeleteSentence
    Public MustOverride Function EndUpdateSentence(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.MemoryResult Implements Dranoto.TMServer.Client.IClientProxy.EndUpdateSentence
    ''' <summary>
    ''' The terminology operations follow the same Begin/End/synchronous pattern and return
    ''' TerminologyResult instead of MemoryResult.
    ''' </summary>
    Public MustOverride Function BeginAddTerminology(ByVal Pair As Dranoto.TMServer.Base.TerminologyPair, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginAddTerminology
    Public MustOverride Function EndAddTerminology(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.TerminologyResult Implements Dranoto.TMServer.Client.IClientProxy.EndAddTerminology
    Public MustOverride Function AddTerminology(ByVal Pair As Dranoto.TMServer.Base.TerminologyPair) As Dranoto.TMServer.Base.TerminologyResult Implements Dranoto.TMServer.Client.IClientProxy.AddTerminology
    Public MustOverride Function DeleteRelation(ByVal Relation As Dranoto.TMServer.Base.RelationInfo) As Dranoto.TMServer.Base.TerminologyResult Implements Dranoto.TMServer.Client.IClientProxy.DeleteRelation
    Public MustOverride Function UpdateLemma(ByVal Lemma As Dranoto.TMServer.Base.LemmaInfo) As Dranoto.TMServer.Base.TerminologyResult Implements Dranoto.TMServer.Client.IClientProxy.UpdateLemma
    Public MustOverride Function BeginDeleteRelation(ByVal Relation As Dranoto.TMServer.Base.RelationInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginDeleteRelation
    Public MustOverride Function EndDeleteRelation(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.TerminologyResult Implements Dranoto.TMServer.Client.IClientProxy.EndDeleteRelation
    Public MustOverride Function BeginUpdateLemma(ByVal Lemma As Dranoto.TMServer.Base.LemmaInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginUpdateLemma
    Public MustOverride Function EndUpdateLemma(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.TerminologyResult Implements Dranoto.TMServer.Client.IClientProxy.EndUpdateLemma
    ''' <summary>
    ''' What ForceUpdate changes is decided entirely by the override; the base class stores no
    ''' language list.
    ''' </summary>
    Public MustOverride Function GetAvailableLanguages(ByVal ForceUpdate As Boolean) As Dranoto.TMServer.Base.Language() Implements Dranoto.TMServer.Client.IClientProxy.GetAvailableLanguages
    Public MustOverride Function GetTerminologyAttributeTypes(ByVal ForceUpdate As Boolean) As Dranoto.TMServer.Base.TerminologyAttributeTypeDictionary Implements Dranoto.TMServer.Client.IClientProxy.GetTerminologyAttributeTypes
    ''' <summary>
    ''' Batch operations carry a whole BatchLookupInfo or BatchScanInfo in one request and return a
    ''' single batch result object.
    ''' </summary>
    Public MustOverride Function BatchLookup(ByVal BatchLookupInfo As Dranoto.TMServer.Base.BatchLookupInfo) As Dranoto.TMServer.Base.BatchLookupResult Implements Dranoto.TMServer.Client.IClientProxy.BatchLookup
    Public MustOverride Function BatchScan(ByVal BatchScanInfo As Dranoto.TMServer.Base.BatchScanInfo) As Dranoto.TMServer.Base.BatchScanResult Implements Dranoto.TMServer.Client.IClientProxy.BatchScan
    Public MustOverride Function BeginBatchLookup(ByVal BatchLookupInfo As Dranoto.TMServer.Base.BatchLookupInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginBatchLookup
    Public MustOverride Function BeginBatchScan(ByVal BatchScanInfo As Dranoto.TMServer.Base.BatchScanInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginBatchScan
    Public MustOverride Function EndBatchLookup(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.BatchLookupResult Implements Dranoto.TMServer.Client.IClientProxy.EndBatchLookup
    Public MustOverride Function EndBatchScan(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.BatchScanResult Implements Dranoto.TMServer.Client.IClientProxy.EndBatchScan
    ''' <summary>
    ''' Synchronous only; no Begin/End pair is declared for floating licenses.
    ''' </summary>
    Public MustOverride Function RequestFloatingLicense(ByVal FloatingLicenseInfo As Dranoto.TMServer.Base.FloatingLicenseInfo) As Dranoto.TMServer.Base.FloatingLicenseResult Implements Dranoto.TMServer.Client.IClientProxy.RequestFloatingLicense
    Public MustOverride Function UpdateProject(ByVal ProjectInfo As Dranoto.TMServer.Base.ProjectInfo) As Dranoto.TMServer.Base.ProjectResult Implements Dranoto.TMServer.Client.IClientProxy.UpdateProject
    Public MustOverride Function BeginUpdateProject(ByVal ProjectInfo As Dranoto.TMServer.Base.ProjectInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginUpdateProject
    Public MustOverride Function EndUpdateProject(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.ProjectResult Implements Dranoto.TMServer.Client.IClientProxy.EndUpdateProject
    Public MustOverride Function AutoSearch(ByVal AutoSearchInfo As Dranoto.TMServer.Base.AutoSearchInfo) As Dranoto.TMServer.Base.AutoSearchResult Implements Dranoto.TMServer.Client.IClientProxy.AutoSearch
    Public MustOverride Function BeginAutoSearch(ByVal AutoSearchInfo As Dranoto.TMServer.Base.AutoSearchInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginAutoSearch
    Public MustOverride Function EndAutoSearch(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.AutoSearchResult Implements Dranoto.TMServer.Client.IClientProxy.EndAutoSearch
    ''' <summary>
    ''' Follows the same synchronous plus Begin/End pattern as UpdateProject, but with package-level
    ''' info and result types.
    ''' </summary>
    Public MustOverride Function UpdateProjectPackage(ByVal ProjectPackageInfo As Dranoto.TMServer.Base.ProjectPackageInfo) As Dranoto.TMServer.Base.ProjectPackageResult Implements Dranoto.TMServer.Client.IClientProxy.UpdateProjectPackage
    Public MustOverride Function BeginUpdateProjectPackage(ByVal ProjectPackageInfo As Dranoto.TMServer.Base.ProjectPackageInfo, ByVal Callback As System.AsyncCallback, ByVal State As Dranoto.TMServer.Client.AsyncCallState) As System.IAsyncResult Implements Dranoto.TMServer.Client.IClientProxy.BeginUpdateProjectPackage
    Public MustOverride Function EndUpdateProjectPackage(ByVal ar As System.IAsyncResult) As Dranoto.TMServer.Base.ProjectPackageResult Implements Dranoto.TMServer.Client.IClientProxy.EndUpdateProjectPackage
#End Region
#Region " Properties "
    ''' <summary>
    ''' The copy of the configuration object for this proxy.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Configuration() As Dranoto.TMServer.Client.ProxyConfiguration Implements Dranoto.TMServer.Client.IClientProxy.Configuration
        Get
            ' Returns the stored reference itself.
            Return Me.m_Configuration
        End Get
        Protected Set(ByVal Value As Dranoto.TMServer.Client.ProxyConfiguration)
            ' Stores the reference as given and leaves IsConfigured unchanged, so a derived
            ' Configure must set both.
            m_Configuration = Value
        End Set
    End Property
    ''' <summary>
    ''' Since the ID can only be calculated within the Create procedure, it has to be specified from there.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer Implements Dranoto.TMServer.Client.IClientProxy.GetHashCode
        ' Returns Object's default hash code, which is tied to this instance rather than to its
        ' configuration, so two proxies with equal settings still get separate values.
        Return MyBase.GetHashCode()
    End Function
    ''' <summary>
    ''' Gets the Proxy Id, available only after the proxy has been configured.
    ''' </summary>
    Public ReadOnly Property Id() As String Implements Dranoto.TMServer.Client.IClientProxy.Id
        Get
            ' Turns the hash code into text with the invariant culture, so a value such as -12345
            ' always becomes "-12345" whatever the thread's culture is. The string is the same
            ' before and after Configure, since nothing here depends on configuration.
            Return (Me.GetHashCode.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Get
    End Property
    ''' <summary>
    ''' True if the proxy was configured (its Configure function was called) otherwise, False.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsConfigured() As Boolean Implements Dranoto.TMServer.Client.IClientProxy.IsConfigured
        Get
            ' Reads the field directly, so a derived class that writes m_IsConfigured without the
            ' setter skips the configuration reset below.
            Return m_IsConfigured
        End Get
        Protected Set(ByVal Value As Boolean)
            ' Setting True leaves the configuration untouched; only setting False has a side
            ' effect.
            m_IsConfigured = Value
            If Value = False Then
                ' Clearing the reference when the flag goes False means IsConfigured and a
                ' non-null Configuration go back to matching, and a later True must come with a
                ' fresh Configuration.
                m_Configuration = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' 3 checks made before every operation
    ''' </summary>
    ''' <param name="RequiredAccessLevel">The operation's required access level (R/W)</param>
    Protected Function CheckStatusForCall(ByVal RequiredAccessLevel As ProxyOperations) As Boolean
        ' The function either returns True or throws, so callers can treat reaching the next
        ' statement as permission to proceed.
        Dim MyResult As Boolean = True
        ' Checks run in a fixed order: configured, then idle, then access level. The order matters
        ' because the third check dereferences Configuration, which is only set once the proxy is
        ' configured.
        If (Not Me.IsConfigured) Then
            ' The message text is looked up by resource key through ExHandler, as is the one for
            ' the pending-call case.
            Throw New ProxyConfigurationException(ExHandler.GetString("ProxyNotConfigured"))
        ElseIf (Me.IsInAsyncCall) Then
            ' Rejects a new call, even a synchronous one, while an asynchronous call is marked
            ' pending on this instance.
            Throw New ProxyConfigurationException(ExHandler.GetString("ProxyInAsyncCall"))
        ElseIf (((Me.Configuration.AllowedOperations) And (RequiredAccessLevel)) <> RequiredAccessLevel) Then
            ' Masking the allowed operations with the required level and comparing the result back
            ' to the required level demands every requested bit. For example, a proxy allowed only
            ' Read that asks for Read Or Write keeps only Read after the And, which does not equal
            ' the request, so this throws. The requested level's name is formatted into the
            ' message.
            Throw New ProxyConfigurationException(String.Format(My.Resources.Exceptions.ProxyNotConfigured, (RequiredAccessLevel.ToString)))
        Else
            ' Always reached when all three checks pass.
            MyResult = True
        End If
        'If execution gets here, all its fine.
        Return MyResult
    End Function
    ''' <summary>
    ''' True if the configuration object was set and the proxy has all the necessary information
    ''' to contact the server in read-only mode.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property IsForReading() As Boolean Implements Dranoto.TMServer.Client.IClientProxy.IsForReading
        Get
            ' Unlike CheckStatusForCall, this does not look at IsInAsyncCall, so it answers even
            ' while a call is pending.
            If Me.IsConfigured Then
                ' True whenever Read is among the allowed operations, also when Write is
                ' allowed as well.
                Return (((Me.Configuration.AllowedOperations And ProxyOperations.Read) = ProxyOperations.Read))
            Else
                ' Asking before configuration throws instead of returning False, so callers must
                ' check IsConfigured first.
                Throw New ProxyConfigurationException(ExHandler.GetString("ProxyMustBeConfigured"))
            End If
        End Get
    End Property
    ''' <summary>
    ''' True if the configuration object was set and the proxy has all the necessary information
    ''' to contact the server in write-only mode.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property IsForWriting() As Boolean Implements Dranoto.TMServer.Client.IClientProxy.IsForWriting
        Get
            ' Tests the Write bit alone, so a proxy allowed both Read and Write reports True here
            ' and in IsForReading.
            If Me.IsConfigured Then
                ' True whenever Write is among the allowed operations, also when Read is
                ' allowed as well.
                Return (((Me.Configuration.AllowedOperations And ProxyOperations.Write) = ProxyOperations.Write))
            Else
                ' Same rule as IsForReading: an unconfigured proxy throws instead of reporting
                ' False.
                Throw New ProxyConfigurationException(ExHandler.GetString("ProxyMustBeConfigured"))
            End If
        End Get
    End Property
    ''' <summary>
    ''' True if the proxy is currently handling an asynchronous call. 
    ''' Since all call are asynchronous, only one call per for Proxy instance call can be pending at a time.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsInAsyncCall() As Boolean Implements Dranoto.TMServer.Client.IClientProxy.IsInAsyncCall
        Get
            ' Nothing in the base class sets this flag, so it stays False unless a derived class
            ' sets it around its Begin and End methods.
            Return m_IsInAsyncCall
        End Get
        Protected Set(ByVal Value As Boolean)
            ' The setter only stores the value, with no locking or event, so setting and clearing
            ' the flag is entirely the derived class's job.
            m_IsInAsyncCall = Value
        End Set
    End Property
#End Region
End Class
