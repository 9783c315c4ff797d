''' <summary>
''' FilterOperatorDefaultValue: the operator a filter row cell starts with. Every operator
''' the filter row offers is named here too, since the layout maps the operators onto
''' these members by name.
''' </summary>
Public Enum FilterOperatorDefaultValue
	[Default]
	Equals
	NotEquals
	LessThan
	LessThanOrEqualTo
	GreaterThan
	GreaterThanOrEqualTo
	[Like]
	Match
	StartsWith
	Contains
	EndsWith
	DoesNotStartWith
	DoesNotContain
	DoesNotEndWith
	DoesNotMatch
	NotLike
End Enum
