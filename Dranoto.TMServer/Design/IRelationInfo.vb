' Identifies a relation to COM clients by its two lemma IDs; its DispIds start at 2.
Imports System.Runtime.InteropServices

Namespace Design

	<ComVisible(True)> _
    <Guid("CB479833-0F6D-4b7e-985A-C8849C74DF77")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IRelationInfo
		<DispId(2)> Property Lemma1Id() As Integer
		<DispId(3)> Property Lemma2Id() As Integer
	End Interface
End Namespace
