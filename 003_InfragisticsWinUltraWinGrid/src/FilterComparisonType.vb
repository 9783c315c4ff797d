''' <summary>
''' FilterComparisonType: whether filter conditions compare text with case.
''' </summary>
Public Enum FilterComparisonType
	[Default]
	CaseSensitive
	CaseInsensitive
End Enum
