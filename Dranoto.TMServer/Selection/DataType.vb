' Lists value types; explicit values skip 2 and 4, so members are not numbered by position.
Namespace Selection

	Public Enum DataType
		None
		[String] = 1
		[Integer] = 3
		[Date] = 5
		[Boolean] = 6
		TerminologyAttribute = 7
		ShortInteger = 8
	End Enum

End Namespace
