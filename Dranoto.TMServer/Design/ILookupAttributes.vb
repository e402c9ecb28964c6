Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Name, type and value of a lookup attribute, all strings, so the type is a name rather than a
    ''' TerminologyAttributeType.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("BCA5BC8D-6A15-4781-AE91-9F76B3514C81")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILookupAttributes

        <DispId(1)> Property AttributeName() As String
        <DispId(2)> Property AttributeType() As String
        <DispId(3)> Property AttributeValue() As String

    End Interface

End Namespace
