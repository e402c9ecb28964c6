' Exposes one package task file to COM: its ID, name, content type, size, bytes, uploader and
' upload time. SetFileContent takes the bytes In only, so nothing is copied back.
Imports System.Runtime.InteropServices


Namespace Design

	<ComVisible(True)> _
    <Guid("0DF6EC05-B712-4961-ABF0-C392377E47D5")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IProjectPackageTaskFile

		<DispId(1)> Property FileID As Int32
		<DispId(2)> Property Name As String
		<DispId(3)> Property ContentType As String
		<DispId(4)> Property Size As Int64
		<DispId(5)> Property FileContent As Byte()
		<DispId(6)> Sub SetFileContent(<[In]()> ByRef theFile() As Byte)
		<DispId(7)> Property UploadedOn As DateTime
		<DispId(8)> Property UploadedBy As String

	End Interface

End Namespace
