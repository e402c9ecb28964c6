Imports Dranoto.TMServer
Imports Dranoto.TMServer.Base
Imports Xunit

''' <summary>
''' Protocol from a URI, user roles and permissions, match ordering.
''' </summary>
Public Class ProtocolAndMatchTests

    ''' <summary>
    ''' Each row pairs a URI with the prefix ProtocolFromUri should report. The prefix keeps the
    ''' whole scheme plus "//", so a dotted scheme such as soap.tcp is not cut at the dot, and a
    ''' path or port after the scheme does not change it.
    ''' </summary>
    <Theory>
    <InlineData("http://localhost:8080/TEAMserver/", "http://")>
    <InlineData("https://host/TEAMserver", "https://")>
    <InlineData("tcp://host:1846/TMServer", "tcp://")>
    <InlineData("soap.tcp://host/TMServer", "soap.tcp://")>
    Public Sub ProtocolComesFromTheUriPrefix(ByVal uri As String, ByVal prefix As String)
        Assert.Equal(prefix, Protocol.ProtocolFromUri(uri).ProtocolPrefix)
    End Sub

    ''' <summary>
    ''' Three failure paths are expected. A well-formed but unknown scheme raises
    ''' ApplicationException. A URI with no "//" raises ArgumentException. Nothing raises
    ''' ArgumentNullException.
    ''' </summary>
    <Fact>
    Public Sub UnknownOrMissingProtocolIsRefused()
        Assert.Equal("The protocol prefix 'ftp://' is invalid. Must be one of: 'http://', 'https://', 'tcp://', 'soap.tcp://', etc",
                     Assert.Throws(Of ApplicationException)(Sub() Protocol.ProtocolFromUri("ftp://host/x")).Message)
        Assert.Equal("The standard protocol separator '//' could not be found in the URI argument 'uri'",
                     Assert.Throws(Of ArgumentException)(Sub() Protocol.ProtocolFromUri("host/TEAMserver")).Message)
        Assert.Throws(Of ArgumentNullException)(Sub() Protocol.ProtocolFromUri(Nothing))
    End Sub

    <Fact>
    Public Sub UserRoleAndPermissionsDecideWhatAUserMay()
        Dim user As New User("ann") With {.UserRoleId = "Translator", .IsActive = True, .ProvideFloatingLicense = True}
        Assert.True(user.IsInRole("Translator"))
        ' IsInRole compares the role id case-sensitively, so "translator" does not match
        ' "Translator".
        Assert.False(user.IsInRole("translator"))
        Assert.False(user.PermissionsRetrieved)

        ' PermissionsRetrieved follows whatever permissions object is currently assigned. It turns
        ' True for one with a DefaultPermission set, and back to False when a freshly constructed
        ' UserPermissions replaces it, so the flag does not stay set once raised.
        user.Permissions = New UserPermissions With {.DefaultPermission = New LanguageLevel(LanguageLevel.NoWriteAllowed)}
        Assert.True(user.PermissionsRetrieved)
        user.Permissions = New UserPermissions()
        Assert.False(user.PermissionsRetrieved)

        ' A last date of today is accepted and yesterday is refused. With the date pushed far
        ' ahead, an inactive user is still refused, so IsActive is checked on its own and not
        ' through the date.
        user.FloatingLicenseLastDate = Now.Date
        Assert.True(user.CanRequestFloatingLicense())
        user.FloatingLicenseLastDate = Now.Date.AddDays(-1)
        Assert.False(user.CanRequestFloatingLicense())
        user.FloatingLicenseLastDate = Date.MaxValue
        user.IsActive = False
        Assert.False(user.CanRequestFloatingLicense())

        ' UserRole equality goes by UserRoleId and PermissionLevel: a different Restricted still
        ' compares equal, while a different PermissionLevel does not.
        Assert.Equal(New UserRole With {.UserRoleId = "Admin", .PermissionLevel = 1},
                     New UserRole With {.UserRoleId = "Admin", .PermissionLevel = 1, .Restricted = True})
        Assert.NotEqual(New UserRole With {.UserRoleId = "Admin", .PermissionLevel = 1}, New UserRole With {.UserRoleId = "Admin", .PermissionLevel = 2})
    End Sub

    <Fact>
    Public Sub MatchesSortByScoreAndReverseComparerPutsBestFirst()
        Dim low As New ScanMatch With {.Score = 0.5, .SrcSentence = "a"}
        Dim high As New ScanMatch With {.Score = 0.95, .SrcSentence = "b"}
        Dim mid As New ScanMatch With {.Score = 0.75, .SrcSentence = "c"}

        Dim ascending As ScanMatch() = {high, low, mid}
        ' With no comparer, Array.Sort uses ScanMatch's own CompareTo, which orders by Score
        ' ascending: 0.5, 0.75, 0.95.
        Array.Sort(ascending)
        Assert.Equal({low, mid, high}, ascending)

        Dim best As ScanMatch() = {low, Nothing, high, mid}
        ' MatchReverseComparer orders by Score descending and places Nothing ahead of every real
        ' match.
        Array.Sort(best, New MatchReverseComparer())
        Assert.Equal({Nothing, high, mid, low}, best)

        Dim terms As LookupMatch() = {New LookupMatch With {.Score = 2}, New LookupMatch With {.Score = 1}}
        ' LookupMatch also sorts ascending by Score, so the match with score 1 moves ahead of the
        ' one with score 2.
        Array.Sort(terms)
        Assert.Equal(1.0, terms(0).Score)
    End Sub

    <Fact>
    Public Sub ComparingMatchesOfOtherKindsIsRefused()
        ' CompareTo and the reverse comparer throw ArgumentException for operands outside their
        ' type. ScanMatch refuses a string, LookupMatch refuses a ScanMatch, and the comparer
        ' refuses a pair of LookupMatch instances.
        Assert.Equal("It isn't a ScanMatch instance.", Assert.Throws(Of ArgumentException)(Function() New ScanMatch().CompareTo("x")).Message)
        Assert.Equal("They aren't LookupMatch instances.", Assert.Throws(Of ArgumentException)(Function() New LookupMatch().CompareTo(New ScanMatch())).Message)
        Assert.Equal("They aren't match instances.",
                     Assert.Throws(Of ArgumentException)(Function() New MatchReverseComparer().Compare(New LookupMatch(), New LookupMatch())).Message)
        ' Comparing an instance with Nothing returns 1, so any instance ranks above Nothing under
        ' CompareTo.
        Assert.Equal(1, New ScanMatch().CompareTo(Nothing))
    End Sub

End Class
