Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' An interface for webservice functions - this interfce for documentation purposes and NOT USED 
    ''' to inherit from - so this specification need NOT be kept syncronised with the interface in the 
    ''' actual webservice (namely: TME_WS.asmx.vb)
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(True), Guid("58CCF731-4EFA-4ef1-B24A-9428908C214E"), _
     InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface ITranslationPair

        ''' <summary>
        ''' DispIds 1 to 11 describe the pair and 100 to 110 its context. Keep them fixed, since COM
        ''' clients call by number.
        ''' </summary>
        <DispId(1)> Property SrcSentence() As String

        <DispId(2)> Property TgtSentence() As String

        ''' <summary>
        ''' Language IDs are Int32 here, not the 16-bit primary and sub split used by IScanMatch.
        ''' </summary>
        <DispId(3)> Property SrcLangID() As Int32

        <DispId(4)> Property TgtLangID() As Int32

        <DispId(5)> Property FileID() As Int32

        <DispId(6)> Property Filename() As String

        <DispId(7)> Property RowID() As String

        <DispId(8)> Property SrcUserNick() As String

        <DispId(9)> Property TgtUserNick() As String

        <DispId(10)> Property SrcDateStamp() As DateTime

        <DispId(11)> Property TgtDateStamp() As DateTime

        ''' <summary>
        ''' These are the same fields as the batch-level ones on IProjectTranslationPairs.
        ''' </summary>
        <DispId(100)> Property IsSrcSrc() As Boolean

        <DispId(101)> Property IsTgtSrc() As Boolean

        <DispId(102)> Property Subject() As String

        <DispId(103)> Property Client() As String

        <DispId(104)> Property PrjID() As Int32

        <DispId(105)> Property PrjTitle() As String

        <DispId(106)> Property AllowDuplicates() As Boolean


        'These were moved from ProjectTranslationPair
        <DispId(107)> Property TranslationID() As Int32

        <DispId(108)> Property SrcSentenceIndex() As String

        <DispId(109)> Property TgtSentenceIndex() As String

        <DispId(110)>
        Property IsDuplicate As Boolean

    End Interface

End Namespace
