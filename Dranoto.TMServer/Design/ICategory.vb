Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' A terminology category with an Int32 ID, a name, a token and a TerminologyAttributeType,
    ''' whose ToString gives its token followed by its name in brackets.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("D2C4C0D5-DF59-4499-8A88-3E51DC4A62F8")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ICategory

        <DispId(1)> Property CategoryID() As Int32
        <DispId(2)> Property Name() As String
        <DispId(3)> Property Token() As String
        <DispId(4)> Property AttributeType() As TerminologyAttributeType

    End Interface

End Namespace
