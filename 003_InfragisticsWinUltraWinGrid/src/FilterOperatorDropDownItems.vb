''' <summary>
''' FilterOperatorDropDownItems: the operators a filter row cell offers.
''' </summary>
<Flags()> _
Public Enum FilterOperatorDropDownItems
	None = 0
	Equals = &H1
	NotEquals = &H2
	LessThan = &H4
	LessThanOrEqualTo = &H8
	GreaterThan = &H10
	GreaterThanOrEqualTo = &H20
	[Like] = &H40
	Match = &H80
	StartsWith = &H100
	Contains = &H200
	EndsWith = &H400
	DoesNotStartWith = &H800
	DoesNotContain = &H1000
	DoesNotEndWith = &H2000
	DoesNotMatch = &H4000
	NotLike = &H8000
	[Default] = &H100000
	All = &HFFFF
End Enum
