' Extends IInfo with the inputs of a scan for COM clients. These are the source sentence, the
' exact-only, size-limit and power-scan switches, the match sort order, the file name, and the
' sentences before and after it.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

	<ComVisible(True)> _
    <Guid("B965DEA7-4F6B-4bc4-AE71-28099561B771")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IScanInfo
        Inherits IInfo

        <DispId(5)> Property SrcSentence() As String

        <DispId(6)> Property FindExactOnly() As Boolean
        <DispId(7)> Property LimitSize() As Boolean
        <DispId(9)> Property MatchSortOption() As MatchSortOption
        <DispId(10)> Property OriginalFileName() As String
        <DispId(11)> Property DoPowerScan() As Boolean
        <DispId(12)> Property PreSourceSentences() As String()
        <DispId(13)> Property PostSourceSentences() As String()

        ''' <summary>
        ''' Both setters take their arrays In only, so the caller's arrays are not updated.
        ''' </summary>
        <DispId(16)> Sub SetPreSourceSentences(<[In]()> ByRef theSentences() As String)
        <DispId(17)> Sub SetPostSourceSentences(<[In]()> ByRef theSentences() As String)

    End Interface

End Namespace
