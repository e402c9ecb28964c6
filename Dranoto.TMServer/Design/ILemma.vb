Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' One term of a terminology entry, with its language given as typed PrimaryLangID and
    ''' SubLangID values rather than a packed Int32.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("B5CB5563-B1F8-4F90-97D2-875C9145C242")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILemma

        <DispId(1)> Property Id() As Int32
        <DispId(2)> Property PrimaryLang() As PrimaryLangID
        <DispId(3)> Property SubLang() As SubLangID
        <DispId(4)> Property IsSource() As Boolean
        <DispId(5)> Property IsChecked() As Boolean
        <DispId(6)> Property PrjID() As Int32
        <DispId(7)> Property FileID() As Int32
        ''' <summary>
        ''' Attributes is typed as the concrete LemmaAttributeDictionary, not as
        ''' ILemmaAttributeDictionary, so callers get the class itself.
        ''' </summary>
        <DispId(8)> Property Attributes() As LemmaAttributeDictionary
        <DispId(9)> Property PrjTitle() As String
        <DispId(10)> Property PrjFilename() As String

    End Interface

End Namespace
