' Lists the kinds of entry, with None taking the value 0.
Namespace Selection

	Public Enum EntryType
		None
		TerminologyDB
		TranslationMemory
		[Shared]
	End Enum

End Namespace
