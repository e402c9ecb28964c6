Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' Results of a batch scan as concrete ScanResult objects; Count is declared as a method, and
    ''' ProxyId is a string.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("1121E68A-A7FC-4C6B-AAAD-F98EB45D986D")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IBatchScanResult

        <DispId(1)> Property ScanResults() As ScanResult()
        <DispId(2)> Function Count() As Int32
        <DispId(3)> Property ProxyId() As String

    End Interface

End Namespace
