' Bit flags, exposed to COM, that report the outcome of a project operation. Each member sets one
' distinct bit, so results combine with Or and are checked with And. Success bits occupy the low
' 15 bits, from &H1 to &H4000, and the permission-denied bits start at &H8000.
Imports System.Runtime.InteropServices

Namespace Base

	<Guid("91E9451C-BFB0-4C24-9390-F6223441EA0B")> _
	<ComVisible(True), _
	Flags()> _
	Public Enum ProjectOperationResults
		NoChanges = 0
		ProjectAdded = &H1
		ProjectDeleted = &H2
        ProjectUpdated = &H4
		LanguagesAdded = &H8
		LanguagesDeleted = &H10
		LanguagesUpdated = &H20
		FilesAdded = &H40
		FilesDeleted = &H80
		FilesUpdated = &H100
		SentencesAdded = &H200
		SentencesDeleted = &H400
		SentencesUpdated = &H800
		TranslationsAdded = &H1000
		TranslationsDeleted = &H2000
		TranslationsUpdated = &H4000
        AddProjectPermissionDenied = &H8000
		DeleteProjectPermissionDenied = &H10000
		UpdateProjectPermissionDenied = &H20000
		AddLanguagesPermissionDenied = &H40000
        DeleteLanguagesPermissionDenied = &H80000
		UpdateLanguagesPermissionDenied = &H100000
		AddFilesPermissionDenied = &H200000
		DeleteFilesPermissionDenied = &H400000
		UpdateFilesPermissionDenied = &H800000
		AddSentencesPermissionDenied = &H1000000
		''' <summary>
		''' These multiples of &amp;H1000000 continue the single-bit series, from 2 * &amp;H1000000
		''' = &amp;H2000000 up to 32 * &amp;H1000000 = &amp;H20000000. The bit &amp;H40000000 is
		''' left unused.
		''' </summary>
		UpdateSentencesPermissionDenied = 2 * &H1000000
		DeleteSentencesPermissionDenied = 4 * &H1000000
		AddTranslationsPermissionDenied = 8 * &H1000000
        DeleteTranslationsPermissionDenied = 16 * &H1000000
		UpdateTranslationsPermissionDenied = 32 * &H1000000
        ''' <summary>
        ''' &amp;H80000000 is an Integer literal equal to -2147483648, the sign bit, so any result
        ''' with Failure set reads as negative.
        ''' </summary>
        Failure = &H80000000
	End Enum

End Namespace
