' Carries a terminology pair to COM clients as source and target Lemma objects, with a relation
' token, user nick and date stamp; DispIds start at 2.
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base
Namespace Design
	<ComVisible(True)> _
	<Guid("EF293398-D6D1-4b0b-A0C0-FB0079799E76")> _
	<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface ITerminologyPair
		<DispId(2)> Property DateStamp() As DateTime
		<DispId(3)> Property UserNick() As String
		<DispId(4)> Property RelationToken() As String
		<DispId(5)> Property SrcLemma() As Lemma
		<DispId(6)> Property TgtLemma() As Lemma
	End Interface
End Namespace
