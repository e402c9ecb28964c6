Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' Matches of one lookup as concrete LookupMatch objects; Count is read-only here, unlike the
    ''' Count method of IBatchLookupResult.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("A5DC951A-7AB6-4F42-AE2C-32182C34DEB8")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILookupResult

        <DispId(1)> ReadOnly Property Count() As Int32
        <DispId(2)> Property Matches() As LookupMatch()
        <DispId(3)> Property ProxyId() As String

    End Interface

End Namespace
