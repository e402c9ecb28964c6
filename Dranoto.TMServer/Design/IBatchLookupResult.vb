Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' Results of a batch lookup as concrete LookupResult objects rather than interfaces; Count is
    ''' a method, not a property, and ProxyId is a plain string.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("56AB790F-E10F-47DA-B1B3-A2E36896359B")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IBatchLookupResult

        <DispId(1)> Property LookupResults() As LookupResult()
        <DispId(2)> Function Count() As Int32
        <DispId(3)> Property ProxyId() As String

    End Interface

End Namespace
