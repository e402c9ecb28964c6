' Passed to both DeleteSentence and UpdateSentence of IService. The translation and language IDs
' pick the sentence, and NewSentence holds the replacement text.
Imports System.Runtime.InteropServices

Namespace Design

	<ComVisible(True)> _
    <Guid("C14D364C-6574-4a34-88A4-D5049F0CA67F")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface ISentenceInfo

        <DispId(1)> Property TranslationID() As Int32
        <DispId(2)> Property LangID() As Int32
		<DispId(3)> Property NewSentence() As String

	End Interface

End Namespace
