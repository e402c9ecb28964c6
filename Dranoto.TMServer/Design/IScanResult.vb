' Returns a scan's matches to COM clients as a ScanMatch array, with a read-only Count and a
' string proxy ID.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

	<ComVisible(True)> _
    <Guid("20A9AC19-A76A-4190-97FC-E2B4117F50C1")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IScanResult

        <DispId(1)> ReadOnly Property Count() As Int32
        <DispId(2)> Property Matches() As ScanMatch()
        <DispId(3)> Property ProxyId() As String

    End Interface

End Namespace
