' Describes one match a scan returns to COM clients. It gives where the source came from (project,
' file and string row ID), both sentences with their translation IDs, languages, stamps and user
' nicks, the client and subject, and state flags, alongside the sought, proposed and found
' strings.
Imports System.Runtime.InteropServices

Namespace Design

	<ComVisible(True)> _
    <Guid("D4FCD799-CABB-4434-8010-DA294CFAB9C8")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IScanMatch

        <DispId(1)> Property SrcTranslationID() As Int32
        <DispId(3)> Property PrjID() As Int32
        <DispId(4)> Property PrjTitle() As String
        <DispId(5)> Property PrjFileID() As Int32
        <DispId(6)> Property PrjFileName() As String
        <DispId(7)> Property PrjRowID() As String
        <DispId(8)> Property SrcSentence() As String
        <DispId(10)> Property IsSrcSrc() As Boolean
        <DispId(11)> Property IsTgtSrc() As Boolean
        ''' <summary>
        ''' Languages here are split into primary and sub IDs as 16-bit values, unlike the 32-bit
        ''' language IDs in the project interfaces.
        ''' </summary>
        <DispId(12)> Property SrcPrimaryLangID As Int16
        <DispId(13)> Property SrcSubLangID As Int16
        <DispId(14)> Property TgtSentence() As String
        <DispId(15)> Property TgtTranslationID() As Int32
        <DispId(16)> Property TgtPrimaryLangID As Int16
        <DispId(17)> Property TgtSubLangID As Int16
        <DispId(18)> Property SrcDateStamp() As DateTime
        <DispId(19)> Property TgtDateStamp() As DateTime
        <DispId(20)> Property Subject() As String
        <DispId(21)> Property Client() As String
        <DispId(22)> Property SrcUserNick() As String
        <DispId(23)> Property TgtUserNick() As String

        ''' <summary>
        ''' DispIds jump from 23 to 31 and skip 32 to 35; late-bound clients call by these numbers,
        ''' so existing ones must keep their values.
        ''' </summary>
        <DispId(31)> Property IsGuaranteed() As Boolean
        <DispId(36)> Property IsDeleted() As Boolean
        <DispId(37)> Property IsRepaired() As Boolean
        <DispId(38)> Property SrcSought() As String
        <DispId(39)> Property TgtProposed() As String
        <DispId(40)> Property SrcFound() As String
        <DispId(41)> Property TgtFound() As String
        <DispId(42)> Property IsFoundAsWholeMdbSentence() As Boolean

    End Interface

End Namespace
