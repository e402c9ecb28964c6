' Carries a batch of translation pairs for one project to COM clients. Client, subject, direction
' flags and a duplicates switch are shared by the whole batch.
Imports System.Runtime.InteropServices


Namespace Design

	<ComVisible(True)> _
    <Guid("BD3BED60-92FD-4184-887F-427BC50ED941")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IProjectTranslationPairs

        <DispId(1)> Property AllowDuplicates() As Boolean
        <DispId(2)> Property Client() As String
        <DispId(3)> Property Subject() As String
        <DispId(4)> Property IsSrcSrc() As Boolean
        <DispId(5)> Property IsTgtSrc() As Boolean
        <DispId(6)> Property Pairs() As IBaseTranslationPair()
        <DispId(7)> Property PrjID() As Int32
        <DispId(8)> Property PrjTitle() As String

        ''' <summary>
        ''' Replaces Pairs; the array is marshaled In only, so the caller's array is never written
        ''' back.
        ''' </summary>
        <DispId(9)> Sub SetPairs(<[In]()> ByRef thePairs() As IBaseTranslationPair)

    End Interface

End Namespace
