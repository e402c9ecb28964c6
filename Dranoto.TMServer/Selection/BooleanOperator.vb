' Lists the boolean connectives, with None taking the default value 0.
Namespace Selection

	Public Enum BooleanOperator
		None
		[And]
		[Or]
	End Enum

End Namespace
