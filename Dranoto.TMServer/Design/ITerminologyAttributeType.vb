' Describes a terminology attribute type to COM clients: its ID, token, name and
' AttributeDataType, the Category values it offers, and a read-only HasCategoryValues flag beside
' them.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base
Namespace Design
	<ComVisible(True)> _
	<Guid("A6B09054-6772-43bd-9E64-AFDA0ACEB6D8")> _
	<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface ITerminologyAttributeType
		<DispId(1)> Property Token() As String
		<DispId(2)> Property DataType() As AttributeDataType
		<DispId(3)> Property Name() As String
		<DispId(4)> ReadOnly Property HasCategoryValues() As Boolean
		<DispId(5)> Property CategoryValues() As Category()
		<DispId(6)> Property ID() As Integer
	End Interface
End Namespace
