Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    <ComVisible(True)> _
    <Guid("11D93AAC-673F-4D90-9CB8-A24226DA233E")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILemmaAttributeDictionary

        ''' <summary>
        ''' DispId -4 is the standard COM enumerator ID, which lets For Each in COM clients walk the
        ''' attributes.
        ''' </summary>
        <DispId(-4)> Function GetEnumerator() As IEnumerator
        <DispId(3)> Function Exists(ByVal Key As String) As Boolean
        ''' <summary>
        ''' Add takes only the attribute, with no separate key argument.
        ''' </summary>
        <DispId(4)> Sub Add(ByVal value As LemmaAttribute)
        <DispId(5)> Function Count() As Int32

    End Interface

End Namespace
