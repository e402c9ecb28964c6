Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Dranoto.TMServer.Design

''' <summary>
''' Proxies, translation memory, retrieval, terminology, server facts, projects, the floating
''' licence and Begin calls through TMServerEnabler, as a COM caller uses it, against the stand-in TM server
''' over SOAP/HTTP and over .NET Remoting (tcp://); the translation memory also over soap.tcp.
''' </summary>
<Collection("TMServer")>
Public Class ServerTests

    ''' <summary>
    ''' Shared fixture of the "TMServer" collection; every test builds its proxy configurations from
    ''' it with Config(kind) or Config(kind, password), so all tests hit one running server and put
    ''' kind into their sentences and names so transports do not find each other's data.
    ''' </summary>
    Private ReadOnly m_Server As ServerFixture

    ''' <summary>
    ''' The test framework passes in the collection's fixture; it is kept for every test in this
    ''' class.
    ''' </summary>
    Public Sub New(ByVal server As ServerFixture)
        m_Server = server
    End Sub

    ''' <summary>
    ''' 1033 and 1031 are the Windows locale IDs for US English and German, the same pair every
    ''' ScanInfo and LookupInfo below asks for, so scans find what this pair stores.
    ''' </summary>
    Private Function Pair(ByVal source As String, ByVal target As String) As TranslationPair
        Return New TranslationPair() With {.SrcSentence = source, .TgtSentence = target, .SrcLangID = 1033, .TgtLangID = 1031}
    End Function

    ''' <summary>
    ''' Runs once per transport; the test expects a second CreateProxy with an equal configuration
    ''' to return the existing id rather than register a new proxy.
    ''' </summary>
    <Theory>
    <InlineData("http")>
    <InlineData("tcp")>
    Public Sub ProxiesAreCreatedConfiguredAndRemoved(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            Assert.Equal(id, enabler.CreateProxy(m_Server.Config(kind)))
            Assert.True(enabler.IsProxyAlive(id))
            Assert.True(enabler.IsAlive())

            Dim readOnlyConfig As ProxyConfiguration = m_Server.Config(kind)
            ' Narrowing AllowedOperations to Read must make writes throw
            ' ProxyConfigurationException while Scan and AutoSearch still answer through the same
            ' id.
            readOnlyConfig.AllowedOperations = ProxyOperations.Read
            enabler.ConfigureProxy(id, readOnlyConfig)
            Assert.Throws(Of ProxyConfigurationException)(Function() enabler.AddTranslationPair(id, Pair("Read only " & kind, "Nur lesen")))
            Assert.NotNull(enabler.Scan(id, New ScanInfo() With {.SrcSentence = "Read only", .SrcLangID = 1033, .TgtLangID = 1031}))
            Assert.NotNull(enabler.AutoSearch(id, New AutoSearchInfo()))
            ' BeginAutoSearch returns how many proxies it dispatched to, 1 here, and the result
            ' arrives only through AutoSearchCompleted, so the test waits on the event with a 30
            ' second bound instead of blocking forever.
            Dim searched As New ManualResetEvent(False)
            AddHandler enabler.AutoSearchCompleted, Sub(r) searched.Set()
            Assert.Equal(1, enabler.BeginAutoSearch(New AutoSearchInfo()))
            Assert.True(searched.WaitOne(30000))

            ' After removal the id is unknown, so IsProxyAlive throws TMServerEnablerException
            ' instead of returning False.
            enabler.RemoveProxy(id)
            Assert.Throws(Of TMServerEnablerException)(Function() enabler.IsProxyAlive(id))
        End Using
    End Sub

    <Theory>
    <InlineData("http")>
    <InlineData("tcp")>
    Public Sub AWrongPasswordIsRefused(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            ' Both calls sit inside the lambda because the refusal may surface at CreateProxy or
            ' at the first call; only the message is checked, for the word "password".
            Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() enabler.IsProxyAlive(enabler.CreateProxy(m_Server.Config(kind, "wrong"))))
            Assert.Contains("password", ex.Message)
        End Using
    End Sub

    ''' <summary>
    ''' The only theory that also covers soap.tcp.
    ''' </summary>
    <Theory>
    <InlineData("http")>
    <InlineData("soap.tcp")>
    <InlineData("tcp")>
    Public Sub TranslationMemoryStoresUpdatesAndDeletes(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            Dim added As MemoryResult = enabler.AddTranslationPair(id, Pair("The " & kind & " file is open.", "Die Datei ist offen."))
            Assert.True(added.OperationResult.HasFlag(MemoryOperationResults.TranslationAdded))

            ' The batch path stores a second sentence that the later delete leaves alone, so the
            ' final scan must find exactly that one.
            Dim batch As New ProjectTranslationPairs()
            batch.Pairs = New IBaseTranslationPair() {New BaseTranslationPair() With { _
                .SrcSentence = "The " & kind & " file is closed.", .TgtSentence = "Die Datei ist zu.", .SrcLangID = 1033, .TgtLangID = 1031}}
            Assert.NotNull(enabler.AddTranslationPairs(id, batch))

            ' LangID 1031 selects the target side of the stored pair; FindExactOnly keeps fuzzy
            ' hits out, so Matches(0) is the updated pair.
            Dim update As New SentenceInfo() With {.TranslationID = added.TranslationID, .LangID = 1031, .NewSentence = "Die Datei ist geöffnet."}
            Assert.True(enabler.UpdateSentence(id, update).OperationResult.HasFlag(MemoryOperationResults.TgtUpdated))
            Dim scan As New ScanInfo() With {.SrcSentence = "The " & kind & " file is open.", .SrcLangID = 1033, .TgtLangID = 1031, .FindExactOnly = True}
            Assert.Equal("Die Datei ist geöffnet.", enabler.Scan(id, scan).Matches(0).TgtSentence)

            ' Deleting by TranslationID with the source LangID must report exactly Deleted, not
            ' just carry the flag, and removes the whole pair from exact scans.
            Dim delete As New SentenceInfo() With {.TranslationID = added.TranslationID, .LangID = 1033}
            Assert.Equal(MemoryOperationResults.Deleted, enabler.DeleteSentence(id, delete).OperationResult)
            Assert.Empty(enabler.Scan(id, scan).Matches)
            scan.SrcSentence = "The " & kind & " file is closed."
            Assert.Single(enabler.Scan(id, scan).Matches)
        End Using
    End Sub

    <Theory>
    <InlineData("http")>
    <InlineData("tcp")>
    Public Sub RetrievalScoresAndFindsStoredSentences(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            enabler.AddTranslationPair(id, Pair("Press the " & kind & " button to start.", "Drücken Sie die Taste zum Starten."))
            ' MinScore 50 lets the fuzzy query, which differs only in "start" versus "stop", come
            ' back; the exact query must score 100 and the fuzzy one between 50 and 99.
            Dim exact As New ScanInfo() With {.SrcSentence = "Press the " & kind & " button to start.", .SrcLangID = 1033, .TgtLangID = 1031, .MinScore = 50}
            Dim fuzzy As New ScanInfo() With {.SrcSentence = "Press the " & kind & " button to stop.", .SrcLangID = 1033, .TgtLangID = 1031, .MinScore = 50}
            Assert.Equal(100.0, enabler.Scan(id, exact).Matches(0).Score)
            Dim score As Double = enabler.Scan(id, fuzzy).Matches(0).Score
            Assert.InRange(score, 50.0, 99.0)

            ' The test expects a lemma lookup on "<kind> button" to return the stored pair with
            ' the full target sentence as its target lemma.
            Dim info As New LookupInfo() With {.Lemma = kind & " button", .SrcLangID = 1033, .TgtLangID = 1031}
            Assert.Equal("Drücken Sie die Taste zum Starten.", enabler.Lookup(id, info).Matches(0).Pair.TgtLemma.Lemma)

            ' Fuzzy is sent first and exact second, and the results are expected in request order,
            ' so the scores read {score, 100}.
            Dim scans As New BatchScanInfo()
            scans.ScanInfos = New IScanInfo() {fuzzy, exact}
            Dim scanned As BatchScanResult = enabler.BatchScan(id, scans)
            Assert.Equal({score, 100.0}, {scanned.ScanResults(0).Matches(0).Score, scanned.ScanResults(1).Matches(0).Score})
            Dim lookups As New BatchLookupInfo()
            lookups.LookupInfos = New ILookupInfo() {info}
            Assert.Single(enabler.BatchLookup(id, lookups).LookupResults(0).Matches)
            Assert.NotNull(enabler.AutoSearch(id, New AutoSearchInfo()))
        End Using
    End Sub

    <Theory>
    <InlineData("http")>
    <InlineData("tcp")>
    Public Sub TerminologyIsAddedUpdatedAndDeleted(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            Dim term As New TerminologyPair()
            ' Lemmas carry a primary language and sublanguage 1 instead of an LCID; English with
            ' sublanguage 1 and German with sublanguage 1 make up 1033 and 1031, which the later
            ' lookups use.
            term.SrcLemma = New Lemma() With {.Lemma = kind & " spindle", .PrimaryLang = PrimaryLangID.English, .SubLang = 1}
            term.TgtLemma = New Lemma() With {.Lemma = kind & " Spindel", .PrimaryLang = PrimaryLangID.German, .SubLang = 1}
            Dim added As TerminologyResult = enabler.AddTerminology(id, term)
            ' A positive RelationID and two distinct lemma ids show both sides were stored as
            ' separate lemmas joined by one relation.
            Assert.True(added.RelationID > 0 AndAlso added.SrcLemmaID <> added.TgtLemmaID)

            ' Renaming the target lemma by its id changes what the next lookup of the source lemma
            ' returns.
            Dim lemma As New LemmaInfo() With {.LemmaID = added.TgtLemmaID, .NewLemma = kind & " Welle"}
            Assert.True(enabler.UpdateLemma(id, lemma).IsSuccess())
            Dim info As New LookupInfo() With {.Lemma = kind & " spindle", .SrcLangID = 1033, .TgtLangID = 1031}
            Assert.Equal(kind & " Welle", enabler.Lookup(id, info).Matches(0).Pair.TgtLemma.Lemma)

            ' The relation is addressed by its two lemma ids; once it is gone the lookup may
            ' return Nothing or an empty Matches, and the null-conditional call accepts both.
            Dim relation As New RelationInfo() With {.Lemma1Id = added.SrcLemmaID, .Lemma2Id = added.TgtLemmaID}
            Assert.True(enabler.DeleteRelation(id, relation).IsSuccess())
            Assert.Null(enabler.Lookup(id, info).Matches?.FirstOrDefault())
            Assert.True(enabler.GetTerminologyAttributeTypes(id, False).Exists("pos"))
        End Using
    End Sub

    <Theory>
    <InlineData("http")>
    <InlineData("tcp")>
    Public Sub ServerFactsAreCachedUnlessForced(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            ' The second argument forces a refetch: with False the enabler returns the same cached
            ' array instance, with True a new one.
            Dim languages As Language() = enabler.GetAvailableLanguages(id, False)
            Assert.Contains(languages, Function(l) l.LangID = 1031)
            Assert.Same(languages, enabler.GetAvailableLanguages(id, False))
            Assert.NotSame(languages, enabler.GetAvailableLanguages(id, True))
            Assert.True(enabler.GetScoringValues(id).AlternateLookupScore > 0)
        End Using
    End Sub

    ''' <summary>
    ''' Each transport gets its own project id so the two runs do not collide on the shared server;
    ''' adding the same package a second time must report Failure.
    ''' </summary>
    <Theory>
    <InlineData("http", 101)>
    <InlineData("tcp", 102)>
    Public Sub ProjectsAndPackagesAreStored(ByVal kind As String, ByVal projectId As Integer)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            Dim project As New ProjectInfo() With {.Project = New Project(projectId, kind & " project"), .ProjectAction = ProjectInfoActions.Add}
            Assert.Equal(ProjectOperationResults.ProjectAdded, enabler.UpdateProject(id, project).OperationResult)
            Dim package As New ProjectPackageInfo() With {.Package = New ProjectPackage() With {.PrjID = projectId, .PackageID = projectId}, .PackageAction = ProjectInfoActions.Add}
            Assert.Equal(ProjectPackageOperationResults.PackageAdded, enabler.UpdateProjectPackage(id, package).OperationResult)
            Assert.Equal(ProjectPackageOperationResults.Failure, enabler.UpdateProjectPackage(id, package).OperationResult)
        End Using
    End Sub

    <Theory>
    <InlineData("http")>
    <InlineData("tcp")>
    Public Sub EveryFloatingLicenseIsRefused(ByVal kind As String)
        Using enabler As New TMServerEnabler()
            Dim id As String = enabler.CreateProxy(m_Server.Config(kind))
            ' A default FloatingLicenseInfo is enough, since every request is expected to be
            ' refused.
            Assert.False(enabler.RequestFloatingLicense(id, New FloatingLicenseInfo()).CanRequestFloatingLicense)
        End Using
    End Sub

    <Fact>
    Public Sub BeginCallsFanOutToEveryProxy()
        Using enabler As New TMServerEnabler()
            enabler.CreateProxy(m_Server.Config("http"))
            enabler.CreateProxy(m_Server.Config("tcp"))
            Dim added As MemoryResultDictionary = Nothing
            Dim scans As New List(Of ScanResult)()
            Dim completed As New ManualResetEvent(False)
            ' AddTranslationPairCompleted delivers one dictionary with an entry per proxy, while
            ' ScanCompleted fires once per proxy, possibly concurrently, hence the lock on the
            ' list.
            AddHandler enabler.AddTranslationPairCompleted, Sub(r) added = r
            AddHandler enabler.ScanCompleted, Sub(r)
                                                  SyncLock scans
                                                      scans.Add(r)
                                                  End SyncLock
                                              End Sub
            AddHandler enabler.Completed, Sub() completed.Set()

            Assert.Equal(2, enabler.BeginAddTranslationPair(Pair("Fan out to every proxy.", "An alle verteilen.")))
            Assert.True(completed.WaitOne(30000))
            Assert.Equal(2, added.Count)

            ' Without the reset, the signal left set by the add round would satisfy the next wait
            ' at once.
            completed.Reset()
            Dim scan As New ScanInfo() With {.SrcSentence = "Fan out to every proxy.", .SrcLangID = 1033, .TgtLangID = 1031}
            Assert.Equal(2, enabler.BeginScan(scan))
            Assert.True(completed.WaitOne(30000))
            ' The list is polled after Completed because the test does not rely on both
            ' ScanCompleted handlers having run before Completed is raised.
            Assert.True(SpinWait.SpinUntil(Function() scans.Count = 2, 30000))
            Assert.All(scans, Sub(r) Assert.Equal(100.0, r.Matches(0).Score))
        End Using
    End Sub

    <Fact>
    Public Sub CallsToAStoppedServerFail()
        ' A private fixture, not the shared one, so disposing it stops only this server and leaves
        ' the other tests running.
        Dim stopped As New ServerFixture()
        Using enabler As New TMServerEnabler()
            Dim ids As String()
            ' The Finally stops the server even if CreateProxy throws; in that case the exception
            ' ends the test before ids is read.
            Try
                ids = {enabler.CreateProxy(stopped.Config("http")), enabler.CreateProxy(stopped.Config("tcp"))}
                Assert.True(enabler.IsAlive())
            Finally
                stopped.Dispose()
            End Try
            For Each id As String In ids
                ' The calls must fail with a real error from the stopped server, never with a
                ' NullReferenceException; empty arguments suffice because no request is expected
                ' to succeed.
                Assert.IsNotType(Of NullReferenceException)(Assert.ThrowsAny(Of Exception)(Function() enabler.AddTranslationPairs(id, New ProjectTranslationPairs())))
                Assert.IsNotType(Of NullReferenceException)(Assert.ThrowsAny(Of Exception)(Function() enabler.DeleteRelation(id, New RelationInfo())))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyUpdateOverTcpDeletesNothing()
        ' Talks to the binary TCP proxy directly, without the enabler; End blocks until the Begin
        ' call finishes, and Nothing for callback and state is allowed in this Begin/End pattern.
        Using proxy As New BinaryTcpProxy(m_Server.Config("tcp"))
            Dim added As MemoryResult = proxy.AddTranslationPair(Pair("An empty update keeps this.", "Bleibt."))
            ' An empty NewSentence must not be read as a request to delete the sentence.
            Dim update As New SentenceInfo() With {.TranslationID = added.TranslationID, .LangID = 1031, .NewSentence = ""}
            Assert.NotEqual(MemoryOperationResults.Deleted, proxy.EndUpdateSentence(proxy.BeginUpdateSentence(update, Nothing, Nothing)).OperationResult)
        End Using
    End Sub

    <Fact>
    Public Sub RemoveProxyIsRefusedDuringAPendingCall()
        ' The token comes from the stand-in; the request goes to a port that accepts and never answers.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        ' Port 0 takes any free port; the operating system accepts connections into the backlog,
        ' but nothing ever reads or answers them.
        silent.Start()
        Using enabler As New TMServerEnabler()
            Dim config As ProxyConfiguration = m_Server.Config("http")
            config.DestinationUri = "http://localhost:" & CType(silent.LocalEndpoint, IPEndPoint).Port & "/TEAMserver/WebService/SoapService.ashx"
            Dim id As String = enabler.CreateProxy(config)
            Dim completed As New ManualResetEvent(False)
            AddHandler enabler.Completed, Sub() completed.Set()
            ' One proxy is registered, so BeginScan dispatches to exactly one.
            Assert.Equal(1, enabler.BeginScan(New ScanInfo() With {.SrcSentence = "Pending", .SrcLangID = 1033, .TgtLangID = 1031}))

            ' The refusal carries the "NoRemoveInAsyncCall" text from ExHandler, so the message is
            ' compared with that resource rather than a literal.
            Dim ex = Assert.Throws(Of TMServerEnablerException)(Sub() enabler.RemoveProxy(id))
            Assert.Equal(ExHandler.GetString("NoRemoveInAsyncCall"), ex.Message)
            ' Once the call has failed, the proxy can go; a failed call raises no Completed.
            silent.Stop()
            ' Stopping the listener drops the pending connection so the scan fails; removal is
            ' retried until the proxy is no longer busy, for at most 30 seconds.
            Assert.True(SpinWait.SpinUntil(Function() TryRemove(enabler, id), 30000))
            ' WaitOne(0) only samples the event; by now the call has ended, so a raised Completed
            ' would already show.
            Assert.False(completed.WaitOne(0))
        End Using
    End Sub

    ''' <summary>
    ''' Turns only the busy refusal into False so SpinUntil can poll; any other exception propagates
    ''' and fails the test.
    ''' </summary>
    Private Shared Function TryRemove(ByVal enabler As TMServerEnabler, ByVal id As String) As Boolean
        Try
            enabler.RemoveProxy(id)
            Return True
        Catch ex As TMServerEnablerException
            Return False
        End Try
    End Function

End Class
