Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Context of one term pair: source and target languages and terms, plus project, file, row and
    ''' translation IDs, all held as Int32.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("EA5284B6-75E4-4C7A-8AE7-7911B1724620")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IContextInfo

        <DispId(1)> Property SrcLangID() As Int32
        <DispId(2)> Property TgtLangID() As Int32
        <DispId(3)> Property SrcTerm() As String
        <DispId(4)> Property TgtTerm() As String
        <DispId(5)> Property ProjectID() As Int32
        <DispId(6)> Property FileID() As Int32
        <DispId(7)> Property RowID() As Int32
        ''' <summary>
        ''' Sub-language IDs are separate Int32 properties beside SrcLangID and TgtLangID, and
        ''' nothing in the interface ties the two together.
        ''' </summary>
        <DispId(8)> Property SrcSubLangID() As Int32
        <DispId(9)> Property TgtSubLangID() As Int32
        <DispId(10)> Property TranslationID() As Int32

    End Interface

End Namespace
