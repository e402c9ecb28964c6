Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' One lookup request; it inherits Client, Subject, languages, MinScore and the wildcard and
    ''' name flags from IInfo, and adds the lemma and match options.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("E24D5BA8-6513-4C59-A867-A6DB506DC96B")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILookupInfo
        Inherits IInfo

        <DispId(1)> Property AllowFuzzyTerms() As Boolean
        <DispId(2)> Property ExactOnly() As Boolean
        <DispId(3)> Property Lemma() As String
        <DispId(4)> Property MatchSortOption() As MatchSortOption

    End Interface

End Namespace
