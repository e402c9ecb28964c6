Imports System.Runtime.InteropServices

Namespace Design

    <ComVisible(True)> _
    <Guid("7ADBBF7C-F957-4CBA-A035-FFEFD27D8509")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface ILemmaAttribute

        ''' <summary>
        ''' An attribute is identified by its string token together with the Int32 CategoryID it
        ''' belongs to.
        ''' </summary>
        <DispId(1)> Property AttributeToken() As String
        <DispId(2)> Property CategoryID() As Int32
        ''' <summary>
        ''' Value is held as Object; the GetValueAs methods return it as Boolean, DateTime, Int32 or
        ''' String, and SetValue takes the new value ByRef, marked In.
        ''' </summary>
        <DispId(3)> Property Value() As Object
        <DispId(4)> Sub SetValue(<[In]()> ByRef NewValue As Object)
        <DispId(5)> Function GetValueAsBoolean() As Boolean
        <DispId(6)> Function GetValueAsDateTime() As DateTime
        <DispId(7)> Function GetValueAsInteger() As Int32
        <DispId(8)> Function GetValueAsString() As String

    End Interface

End Namespace
