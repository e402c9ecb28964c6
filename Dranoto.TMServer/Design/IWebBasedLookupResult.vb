Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' An interface for webservice functions - this interface for documentation purposes and NOT USED 
    ''' to inherit from
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IWebBasedLookupResult

#Region "Public Properties"

        ''' <summary>
        ''' Read-only here, unlike the three match arrays.
        ''' </summary>
        <DispId(1)> ReadOnly Property Count() As Integer

        ''' <summary>
        ''' Terminology matches use LookupMatch, while both TM lists reuse ScanMatch.
        ''' </summary>
        <DispId(2)> Property TBLookupMatches() As LookupMatch()

        <DispId(3)> Property TMLookupMatches() As ScanMatch()

        <DispId(4)> Property TMConcordanceMatches() As ScanMatch()

        <DispId(5)> Property ProxyId() As String

#End Region 'Public Properties  

    End Interface

End Namespace
