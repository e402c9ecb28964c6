' Declares a COM-visible collection of terminology attribute types with Add, Count and an Exists
' check by string key.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

	<ComVisible(True)> _
    <Guid("F1D1D569-78A1-4220-8401-99711788A58D")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ITerminologyAttributeTypeDictionary
        ''' <summary>
        ''' DispId -4 is the COM new-enum ID, so clients can loop over the collection with For Each.
        ''' </summary>
        <DispId(-4)> Function GetEnumerator() As IEnumerator

        <DispId(3)> Function Exists(ByVal Key As String) As Boolean

        <DispId(4)> Sub Add(ByVal Value As TerminologyAttributeType)

        <DispId(5)> Function Count() As Integer

    End Interface

End Namespace
