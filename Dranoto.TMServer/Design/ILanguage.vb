Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    <ComVisible(True)> _
    <Guid("D0A2FA14-7EED-476E-9E7B-D7F9E83090B5")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILanguage

        ''' <summary>
        ''' LangID packs both parts, which GetPrimaryLangID and GetSubLangID split; on Language,
        ''' 1031 gives PrimaryLangID.German and SubLangID.Default.
        ''' </summary>
        <DispId(1)> Property LangID() As Int32
        <DispId(2)> Property DisplayName() As String
        <DispId(3)> Function GetPrimaryLangID() As PrimaryLangID
        <DispId(4)> Function GetSubLangID() As SubLangID

    End Interface

End Namespace
