''' <summary>
''' FilterComparisonType.
''' </summary>
Public Enum FilterComparisonType
	[Default]
	CaseSensitive
	CaseInsensitive
End Enum
