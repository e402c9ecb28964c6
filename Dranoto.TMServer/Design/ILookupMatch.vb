Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' One lookup hit: a Double score and the matching TerminologyPair, while IInfo.MinScore is an
    ''' Int16.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("0D64992C-0CAA-4AE8-8B33-6F25B41D9392")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILookupMatch

        <DispId(1)> Property Score() As Double
        <DispId(2)> Property Pair() As TerminologyPair

    End Interface

End Namespace
