Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Project ID, file ID and name of a file; Base.File implements it, comparing all three for
    ''' equality but sorting by name only.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("C6FFDB67-73F5-4BA8-99F9-74A0ABE4077B")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IFile

        <DispId(1)> Property PrjID() As Int32
        <DispId(2)> Property FileID() As Int32
        <DispId(3)> Property FileName() As String

    End Interface

End Namespace
