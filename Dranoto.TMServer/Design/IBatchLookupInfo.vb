Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' A batch of lookup requests held as an ILookupInfo array, offered both as a property and
    ''' through the SetLookupInfos method.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("2047EE50-8CD5-44C4-8E16-75F52C4ABF96")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IBatchLookupInfo

        <DispId(1)> Property LookupInfos() As ILookupInfo()
        <DispId(2)> Sub SetLookupInfos(<[In]()> ByRef theLookupInfos() As ILookupInfo)

    End Interface

End Namespace
