Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' A project with a subject, client, due date and closed flag; it holds only a source language,
    ''' with no target language among its members.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("FAB202FB-3BC4-4AD3-A58B-D4457D1CA119")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IProject

        <DispId(1)> Property PrjID() As Int32
        <DispId(2)> Property PrjTitle() As String
        <DispId(3)> Property SrcLangID() As Int32
        <DispId(4)> Property Subject() As String
        <DispId(5)> Property Client() As String
        <DispId(6)> Property DueDate() As Date
        <DispId(7)> Property Closed() As Boolean

    End Interface

End Namespace
