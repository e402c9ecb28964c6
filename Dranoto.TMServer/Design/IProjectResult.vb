' Reports the outcome of a project operation to COM clients as a success test, a
' ProjectOperationResults code and an error description.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base


Namespace Design

	<ComVisible(True)> _
    <Guid("92CD8796-53B9-4B0E-A330-B38F74E996E0")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IProjectResult

		<DispId(1)> Function IsSuccess() As Boolean
		<DispId(2)> Property OperationResult() As ProjectOperationResults
		<DispId(3)> Property ErrorDescription() As String

	End Interface

End Namespace
