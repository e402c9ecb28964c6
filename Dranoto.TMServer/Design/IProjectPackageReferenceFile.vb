' Exposes one package reference file to COM: its file and package IDs, name, content type, size,
' bytes, uploader and upload time, plus a flag saying whether the content was retrieved.
Imports System.Runtime.InteropServices


Namespace Design

	<ComVisible(True)> _
    <Guid("23A57C8E-3688-4744-9884-A41713F86E75")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IProjectPackageReferenceFile

		<DispId(1)> Property FileID As Int32
        <DispId(2)> Property PackageID As Int32
		<DispId(3)> Property Name As String
		<DispId(4)> Property ContentType As String
		<DispId(5)> Property Size As Int64
		<DispId(6)> Property FileContent As Byte()
		<DispId(7)> Sub SetFileContent(<[In]()> ByRef theFile() As Byte)
		<DispId(8)> Property FileContentRetrieved As Boolean
		<DispId(9)> Property UploadedOn As DateTime
		<DispId(10)> Property UploadedBy As String

	End Interface

End Namespace
