' Holds one project sentence's translation state in one language for COM clients. The sentence is
' keyed by project, file, row and language IDs. It also carries the match score and type, flags
' for multiple, propagated or guaranteed matches, the status, lock and do-not-send flags, and the
' last user and time stamp.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base


Namespace Design


    <ComVisible(True)> _
    <Guid("B9DBDB3F-B290-40E8-9D86-8E9C36BC5BE7")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IProjectSentenceTranslation

        <DispId(1)> Property PrjID() As Int32
        <DispId(2)> Property FileID() As Int32
        <DispId(3)> Property RowID() As String
        <DispId(4)> Property LangID() As Int32
        <DispId(5)> Property Score() As Int32
        <DispId(6)> Property MatchType() As ProjectSentenceMatchTypes
        <DispId(7)> Property MultipleMatches() As Boolean
        <DispId(8)> Property Propagated() As Boolean
        <DispId(9)> Property Guaranteed() As Boolean
        <DispId(10)> Property Status() As ProjectSentenceStatus
        <DispId(11)> Property Locked() As Boolean
        <DispId(12)> Property DoNotSend() As Boolean
        <DispId(13)> Property DateStamp() As DateTime
        <DispId(14)> Property UserNick() As String

    End Interface

End Namespace
