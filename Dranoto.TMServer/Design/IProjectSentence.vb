' Identifies one sentence of a project file to COM clients by project ID, file ID and a string row
' ID, with a duplicate flag and a word count.
Imports System.Runtime.InteropServices


Namespace Design

	<ComVisible(True)> _
    <Guid("8D610FF9-881F-4038-A1D5-12B91CF80A41")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IProjectSentence

		<DispId(1)> Property PrjID() As Int32
		<DispId(2)> Property FileID() As Int32
		<DispId(3)> Property RowID() As String
		<DispId(4)> Property Duplicate() As Boolean
        <DispId(5)> Property WordCount() As Int32

	End Interface

End Namespace
