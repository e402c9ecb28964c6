Imports System.Runtime.InteropServices

Namespace Design

    <ComVisible(True)> _
    <Guid("D8FDA103-30B3-459C-AE5D-DF9C78B4F7A0")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILemmaInfo

        ''' <summary>
        ''' Pairs an Int32 lemma ID with a new lemma text given as a string.
        ''' </summary>
        <DispId(1)> Property LemmaID() As Int32
        <DispId(2)> Property NewLemma() As String

    End Interface

End Namespace
