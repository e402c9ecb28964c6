' Exposes to COM the tunable numbers for scoring matches. These are scores for sub-language, file
' name, subject, client, case, wildcard, terminology and alternate lookup matches, penalties for
' separator, capitalization, number, punctuation, embedded code and too-different mismatches, and
' weights for words, punctuation and codes.
Imports System.Runtime.InteropServices

Namespace Design

	<ComVisible(True)> _
    <Guid("DEB72062-31C5-42d3-B784-91D95F3DEE1F")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
	Public Interface IScoringValues
        <DispId(1)> Property TgtSubLangMatchScore() As Double
        <DispId(2)> Property SrcSubLangMatchScore() As Double
		<DispId(3)> Property FilenameMatchScore() As Double
		<DispId(4)> Property SubjectMatchScore() As Double
		<DispId(5)> Property ClientMatchScore() As Double
		<DispId(6)> Property CaseMatchScore() As Double
		''' <summary>
		''' Every value is a Double, and the interface sets no range or sign for any of them.
		''' </summary>
		<DispId(7)> Property LeadingOrTrailingSeparatorMismatchPenalty() As Double
		<DispId(8)> Property CapitalizationMismatchPenalty() As Double
		<DispId(9)> Property NumberMismatchPenalty() As Double
		<DispId(10)> Property PunctuationMismatchPenalty() As Double
		<DispId(11)> Property EmbeddedCodeMismatchPenalty() As Double
		<DispId(12)> Property TooDifferentPenalty() As Double
		<DispId(13)> Property WordWeight() As Double
		<DispId(14)> Property PunctuationWeight() As Double
		<DispId(15)> Property EmbeddedCodeWeight() As Double
		<DispId(16)> Property OuterCodeWeight() As Double
		''' <summary>
		''' These NoLimit scores are separate properties from the two sub-language scores at DispIds
		''' 1 and 2, each holding its own value.
		''' </summary>
		<DispId(17)> Property NoLimitSrcSubLangMatchScore As Double
		<DispId(18)> Property NoLimitTgtSubLangMatchScore As Double
		<DispId(19)> Property WildcardScanMatchScore() As Double
		<DispId(20)> Property TerminologyMatchScore As Double
        <DispId(21)> Property AlternateLookupScore As Double
        <DispId(22)> Property AlternateLookupExactScore As Double

	End Interface

End Namespace
