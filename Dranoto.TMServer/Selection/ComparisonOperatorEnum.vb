' Lists comparison operators, including a Like match, with None as 0.
Namespace Selection

	Public Enum ComparisonOperatorEnum
		None
		Equals
		NotEquals
		LessThan
		GreaterThan
		LessThanOrEqual
		GreaterThanOrEqual
		LikeOperator
	End Enum

End Namespace
