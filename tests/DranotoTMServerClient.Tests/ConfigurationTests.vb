Imports System.Xml

''' <summary>
''' The rules TMServerEnabler's calls rest on that need no server: which configurations are valid,
''' how configurations compare, the proxy dictionary, the resources and the config section.
''' </summary>
Public Class ConfigurationTests

    Private Const Http As String = "http://localhost/TEAMserver/WebService/SoapService.ashx"
    Private Const Issuer As String = "http://localhost/TEAMserver/WebService/TokenIssuer.ashx"

    ''' <summary>
    ''' By default the configuration uses user "Admin", the token issuer above and read access.
    ''' Tests change only the parameters they need.
    ''' </summary>
    Private Shared Function Config(ByVal uri As String, Optional ByVal password As String = "admin", _
            Optional ByVal operations As ProxyOperations = ProxyOperations.Read, Optional ByVal issuerUri As String = Issuer) As ProxyConfiguration
        Dim c As New ProxyConfiguration()
        c.DestinationUri = uri
        c.STRDestinationUri = issuerUri
        c.STRUsername = "Admin"
        c.STRPassword = password
        c.AllowedOperations = operations
        Return c
    End Function

    <Theory>
    <InlineData(Http, "admin", False, ProxyOperations.Read, True)>
    <InlineData("https://localhost/TEAMserver/WebService/SoapService.ashx", "admin", False, ProxyOperations.Write, True)>
    <InlineData("soap.tcp://localhost:18781/TEAMserver/WebService/SoapService.ashx", "admin", False, ProxyOperations.Read, True)>
    <InlineData("tcp://localhost:1846/TMServer", "admin", False, ProxyOperations.Test, True)>
    <InlineData("tcp://h", "admin", False, ProxyOperations.Read, True)>
    <InlineData("ftp://localhost/TEAMserver/WebService", "admin", False, ProxyOperations.Read, False)>
    <InlineData("", "admin", False, ProxyOperations.Read, False)>
    <InlineData(Nothing, "admin", False, ProxyOperations.Read, False)>
    <InlineData(Http, "", False, ProxyOperations.Read, True)>
    <InlineData(Http, "", True, ProxyOperations.Read, False)>
    <InlineData(Http, "admin", True, ProxyOperations.None, False)>
    Public Sub IsValidChecksProtocolCredentialsAndOperations(ByVal uri As String, ByVal password As String, _
            ByVal secure As Boolean, ByVal operations As ProxyOperations, ByVal expected As Boolean)
        Dim c As ProxyConfiguration = Config(uri, password, operations)
        c.SignSecureConversation = secure
        Assert.Equal(expected, c.IsValid())
    End Sub

    <Fact>
    Public Sub NoneNeverClearsTheAllowedOperations()
        ' Assigning None is ignored and the earlier Write flag remains, so None cannot be used to
        ' clear the allowed operations.
        Dim c As ProxyConfiguration = Config(Http, operations:=ProxyOperations.Write)
        c.AllowedOperations = ProxyOperations.None
        Assert.Equal(ProxyOperations.Write, c.AllowedOperations)
    End Sub

    ' The hash covers the flags, DestinationUri and, only with an STRDestinationUri, the STR user
    ' and password; never AllowedOperations. Equality compares the hash and those fields.
    <Theory>
    <InlineData("", Http, "other", ProxyOperations.Read, True)>
    <InlineData(Issuer, Http, "other", ProxyOperations.Read, False)>
    <InlineData(Issuer, Http, "admin", ProxyOperations.Write, True)>
    <InlineData(Issuer, "tcp://localhost:1846/TMServer", "admin", ProxyOperations.Read, False)>
    Public Sub ConfigurationsCompareByTheirHash(ByVal issuerUri As String, ByVal uri As String, ByVal password As String, _
            ByVal operations As ProxyOperations, ByVal expected As Boolean)
        Dim a As ProxyConfiguration = Config(Http, issuerUri:=issuerUri)
        Dim b As ProxyConfiguration = Config(uri, password, operations, issuerUri)
        ' ServerPublicKey is set on one side only, yet the equal rows stay equal, so the key takes
        ' no part in comparison.
        b.ServerPublicKey = New Byte() {1, 2, 3}
        Assert.Equal(expected, a.Equals(b))
        ' Every row also checks that Equals and GetHashCode agree.
        Assert.Equal(expected, a.GetHashCode() = b.GetHashCode())
    End Sub

    <Fact>
    Public Sub DistinctConfigurationsDifferAndSubclassesNeverEqual()
        Dim invalid As ProxyConfiguration = Config("ftp://localhost/a")
        ' A configuration with an unknown scheme hashes to 0.
        Assert.Equal(0, invalid.GetHashCode())
        Assert.False(invalid.Equals(Config(Http, operations:=ProxyOperations.None)))
        Dim encrypted As ProxyConfiguration = Config(Http)
        Dim signed As ProxyConfiguration = Config(Http)
        encrypted.EncryptSecureConversation = True
        signed.SignSecureConversation = True
        ' The encrypt and sign flags differ in both Equals and the hash, so each flag counts
        ' separately.
        Assert.False(encrypted.Equals(signed) OrElse encrypted.GetHashCode() = signed.GetHashCode())

        Dim derived As New DerivedConfiguration()
        derived.DestinationUri = Http
        derived.STRDestinationUri = Issuer
        derived.STRUsername = "Admin"
        derived.STRPassword = "admin"
        derived.AllowedOperations = ProxyOperations.Read
        ' The subclass gets the same hash from the same fields, but Equals is false, so Equals
        ' also requires the exact type.
        Assert.Equal(Config(Http).GetHashCode(), derived.GetHashCode())
        Assert.False(Config(Http).Equals(derived))
    End Sub

    Private Class DerivedConfiguration
        Inherits ProxyConfiguration
    End Class

    <Fact>
    Public Sub ProxyDictionaryRefusesADuplicateId()
        Dim proxies As New ProxyDictionary()
        Dim first As New SoapProxy(Config(Http))
        ' Add returns the id of the proxy it stored, and FirstProxy returns the earliest one
        ' added.
        Assert.Equal(first.Id, proxies.Add(first))
        Assert.Same(first, proxies.FirstProxy)
        Assert.True(first.Equals(first))
        Dim copy(0) As IClientProxy
        proxies.CopyTo(copy, 0)
        Assert.Same(first, copy(0))

        ' A second proxy built from an equal configuration is refused with the resource message,
        ' and the count stays 1.
        Dim ex = Assert.Throws(Of TMServerEnablerException)(Function() proxies.Add(New SoapProxy(Config(Http))))
        Assert.Equal(ExHandler.GetString("ProxyConfigExists"), ex.Message)
        Assert.Equal(1, proxies.Count)
    End Sub

    <Theory>
    <InlineData("InvalidProxyID", "The specified id is invalid.")>
    <InlineData("NoSuchKey", "NoSuchKey" & vbLf & "(The description of the error message could not be found.)")>
    Public Sub ExHandlerReadsTheEmbeddedResources(ByVal name As String, ByVal expected As String)
        ' A missing resource key returns the key followed by a fixed notice on the next line. The
        ' vbLf is swapped for the platform newline so the check holds on any newline convention.
        Assert.Equal(expected.Replace(vbLf, Environment.NewLine), ExHandler.GetString(name))
    End Sub

    <Fact>
    Public Sub SectionHandlerReadsTheEventReceiverPort()
        Dim doc As New XmlDocument()
        doc.LoadXml("<Dranoto.TMServer.Client><eventReceiverPort>19042</eventReceiverPort></Dranoto.TMServer.Client>")
        ' Create gets Nothing for the parent and context and reads only the element passed in.
        Dim info = CType(New TMServerEnablerConfigurationSectionHandler().Create(Nothing, Nothing, doc.DocumentElement), TMServerEnablerInfo)
        Assert.Equal(19042, info.EventReceiverPort)
    End Sub

    <Fact>
    Public Sub EnablerRefusesAnInvalidConfigurationAndAnUnknownId()
        Using enabler As New TMServerEnabler()
            ' CreateProxy refuses an invalid configuration before any proxy exists.
            Dim ex As Exception = Assert.Throws(Of TMServerEnablerException)(Function() enabler.CreateProxy(Config("ftp://localhost/a")))
            Assert.Equal(ExHandler.GetString("InvalidProxyConfig"), ex.Message)
            ex = Assert.Throws(Of TMServerEnablerException)(Function() enabler.IsProxyAlive("42"))
            Assert.Equal(ExHandler.GetString("InvalidProxyID"), ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub EnablerDisposesItsProxies()
        Dim enabler As New TMServerEnabler()
        Dim id As String = enabler.CreateProxy(Config(Http))
        ' Creating a proxy from an equal configuration returns the existing id instead of adding a
        ' second proxy.
        Assert.Equal(id, enabler.CreateProxy(Config(Http)))
        ' A second, different proxy makes Dispose handle more than one.
        enabler.CreateProxy(Config("https://localhost/TEAMserver/WebService/SoapService.ashx"))
        enabler.Dispose()
        ' After Dispose the id no longer resolves, so disposing also removes the proxies.
        Assert.Throws(Of TMServerEnablerException)(Function() enabler.IsProxyAlive(id))
    End Sub

End Class
