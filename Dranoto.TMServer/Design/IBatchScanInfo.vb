Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' A batch of scan requests held as an IScanInfo array, settable as a property or through
    ''' SetScanInfos.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("FDE19331-37C8-4BA4-853A-75ED81FA879F")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IBatchScanInfo

        <DispId(1)> Property ScanInfos() As IScanInfo()
        <DispId(2)> Sub SetScanInfos(<[In]()> ByRef theScanInfos() As IScanInfo)

    End Interface

End Namespace
