''' <summary>
''' SortComparisonType: whether sorting compares text with case.
''' </summary>
Public Enum SortComparisonType
	[Default]
	CaseSensitive
End Enum
