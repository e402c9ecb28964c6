' Reports a terminology operation's outcome to COM clients: a success test, a
' TerminologyOperationResults code and error text. It also gives the relation and both lemma IDs,
' and a read-only count of deleted relations.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base
Namespace Design
	<ComVisible(True)> _
	<Guid("229C042D-2263-450d-84DE-751E804C0783")> _
	<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface ITerminologyResult
		<DispId(1)> Property RelationID() As Integer
		<DispId(2)> Function IsSuccess() As Boolean
		<DispId(3)> Property OperationResult() As TerminologyOperationResults
		<DispId(4)> Property ErrorDescription() As String
		<DispId(5)> Property SrcLemmaID() As Integer
		<DispId(6)> Property TgtLemmaID() As Integer
		<DispId(7)> ReadOnly Property DeletedRelationsCount() As Integer
	End Interface
End Namespace
