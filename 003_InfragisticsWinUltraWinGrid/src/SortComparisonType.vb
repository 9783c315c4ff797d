''' <summary>
''' SortComparisonType.
''' </summary>
Public Enum SortComparisonType
	[Default]
	CaseSensitive
	CaseInsensitive
End Enum
