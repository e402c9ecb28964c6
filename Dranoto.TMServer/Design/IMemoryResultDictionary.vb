Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Memory results looked up by string key; DispId -4 is the COM enumerator ID that For Each in
    ''' COM clients uses.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("DC12BFE0-752B-4CA4-9BDA-F68210A96AA5")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IMemoryResultDictionary

        <DispId(-4)> Function GetEnumerator() As IEnumerator
        <DispId(3)> Function Exists(ByVal Key As String) As Boolean

    End Interface

End Namespace
