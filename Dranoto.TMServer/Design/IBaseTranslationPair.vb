Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' One pair without the project-level settings, which IProjectTranslationPairs carries once for all pairs.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("9FA65AAA-BECE-409F-93C0-FB85BED0AF7E")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IBaseTranslationPair

        ''' <summary>
        ''' COM callers using the dispatch side of this dual interface reach each property by
        ''' DispIds 1 to 14, so renumbering or reusing one breaks late-bound callers already built
        ''' against them.
        ''' </summary>
        <DispId(1)> Property SrcSentence() As String
        <DispId(2)> Property TgtSentence() As String
        <DispId(3)> Property SrcLangID() As Int32
        <DispId(4)> Property TgtLangID() As Int32
        <DispId(5)> Property FileID() As Int32
        <DispId(6)> Property Filename() As String
        ''' <summary>
        ''' RowID is a String here but an Int32 in IContextInfo, so moving a value between them
        ''' needs a conversion.
        ''' </summary>
        <DispId(7)> Property RowID() As String
        <DispId(8)> Property SrcUserNick() As String
        <DispId(9)> Property TgtUserNick() As String
        <DispId(10)> Property SrcDateStamp() As DateTime
        <DispId(11)> Property TgtDateStamp() As DateTime
        <DispId(12)> Property TranslationID() As Int32
        <DispId(13)> Property SrcSentenceIndex() As String
        <DispId(14)> Property TgtSentenceIndex() As String

    End Interface

End Namespace
