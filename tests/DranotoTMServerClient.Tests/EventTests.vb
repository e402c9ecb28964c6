Imports System.Net
Imports System.Net.Sockets
Imports Dranoto.TMServer.Design

''' <summary>
''' With ReceiveEvents, the server's progress reaches TMServerEnabler's Progress and
''' Completed through the event receiver on the port of the config section (App.config), or on
''' the next port when that one is taken.
''' </summary>
<Collection("TMServer")>
Public Class EventTests

    Private Const ConfiguredPort As Integer = 18962
    Private ReadOnly m_Server As ServerFixture

    Public Sub New(ByVal server As ServerFixture)
        m_Server = server
    End Sub

    ''' <summary>Adds four pairs through a proxy with events and returns the progress received.</summary>
    Private Function AddWithEvents(ByVal enabler As TMServerEnabler, ByVal text As String, ByRef completed As Integer) As List(Of Short)
        Dim progress As New List(Of Short)()
        Dim count As Integer
        AddHandler enabler.Progress, Sub(p) progress.Add(p)
        AddHandler enabler.Completed, Sub() count += 1
        Dim config As ProxyConfiguration = m_Server.Config("http")
        config.ReceiveEvents = True
        Dim id As String = enabler.CreateProxy(config)
        Dim pairs As New ProjectTranslationPairs()
        pairs.Pairs = Enumerable.Range(1, 4).Select(Function(i) New BaseTranslationPair() With { _
            .SrcSentence = text & " " & i, .TgtSentence = "Satz " & i, .SrcLangID = 1033, .TgtLangID = 1031}).ToArray()
        Assert.NotNull(enabler.AddTranslationPairs(id, pairs))
        completed = count
        Return progress
    End Function

    <Fact>
    Public Sub ServerProgressReachesTheEnabler()
        Dim completed As Integer
        Using enabler As New TMServerEnabler()
            Assert.Equal(New Short() {25, 50, 75, 100}, AddWithEvents(enabler, "Events on", completed))
            Assert.Equal(1, completed)
            Assert.True(ServerFixture.IsListening(ConfiguredPort))
        End Using
        Assert.False(ServerFixture.IsListening(ConfiguredPort))
    End Sub

    <Fact>
    Public Sub TheReceiverTakesTheNextPortWhenTheConfiguredOneIsTaken()
        Dim taken As New TcpListener(IPAddress.Loopback, ConfiguredPort)
        taken.Start()
        Try
            Dim completed As Integer
            Using enabler As New TMServerEnabler()
                Assert.Equal(100, AddWithEvents(enabler, "Port taken", completed).Last())
                Assert.True(ServerFixture.IsListening(ConfiguredPort + 1))
            End Using
        Finally
            taken.Stop()
        End Try
    End Sub

End Class
