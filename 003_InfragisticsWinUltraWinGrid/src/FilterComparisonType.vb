''' <summary>
''' FilterComparisonType: whether filter conditions compare text with case.
''' </summary>
Public Enum FilterComparisonType
	[Default]
	CaseInsensitive
End Enum
