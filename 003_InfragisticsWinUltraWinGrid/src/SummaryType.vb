''' <summary>
''' SummaryType.
''' </summary>
Public Enum SummaryType
	Average
	Count
	[Custom]
	Formula
	Maximum
	Minimum
	Sum
End Enum
