Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Settings that scan and lookup requests share. IScanInfo and ILookupInfo inherit them.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("1C9B2286-52A0-4532-8AE5-AAF469C69875")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IInfo

        <DispId(1)> Property Client() As String
        <DispId(2)> Property Subject() As String
        <DispId(3)> Property SrcLangID() As Int32
        <DispId(4)> Property TgtLangID() As Int32
        <DispId(8)> Property MinScore() As Int16
        <DispId(14)> Property UseWildcards() As Boolean
        <DispId(15)> Property IncludeFileAndProjectNames() As Boolean

    End Interface

End Namespace
