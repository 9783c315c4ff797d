''' <summary>
''' FilterComparisionOperator: the comparison a filter condition makes.
''' </summary>
Public Enum FilterComparisionOperator
	Equals
	NotEquals
	LessThan
	LessThanOrEqualTo
	GreaterThan
	GreaterThanOrEqualTo
	[Like]
	Match
	NotLike
	DoesNotMatch
	StartsWith
	DoesNotStartWith
	EndsWith
	DoesNotEndWith
	Contains
	DoesNotContain
	[Custom]
End Enum
