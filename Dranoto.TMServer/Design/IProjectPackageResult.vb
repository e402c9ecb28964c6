' Reports the outcome of a project package operation to COM clients as a success test, a
' ProjectPackageOperationResults code and an error description.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base


Namespace Design

	<ComVisible(True)> _
	<Guid("9BB2D5B0-2588-4D81-BD26-5B5E7F475A29")> _
	<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IProjectPackageResult

		<DispId(1)> Function IsSuccess() As Boolean
		<DispId(2)> Property OperationResult() As ProjectPackageOperationResults
		<DispId(3)> Property ErrorDescription() As String

	End Interface

End Namespace
