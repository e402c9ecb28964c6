' Declares the dual COM interface for a project package: its project, package and target language
' IDs, title, initial task file, and who created or closed it and when.
Imports System.Runtime.InteropServices


Namespace Design

    ''' <summary>
    ''' COM clients bind to this GUID and to the DispIds below, so existing values must not change.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("BAF774BD-051A-4DB9-972F-0D201AA71E45")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IProjectPackage

        <DispId(1)> Property PrjID() As Int32
        <DispId(2)> Property PackageID() As Int32
        <DispId(3)> Property PackageTitle() As String
        <DispId(4)> Property TgtLangID() As Int32
        <DispId(5)> Property InitialTaskFileID() As Int32
        <DispId(6)> Property CreatedOn() As DateTime
        <DispId(7)> Property CreatedBy() As String
        <DispId(8)> Property Closed() As Boolean
        <DispId(9)> Property ClosedOn() As DateTime
        <DispId(10)> Property ClosedBy() As String

    End Interface

End Namespace
