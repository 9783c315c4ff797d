''' <summary>
''' SummaryType: how a summary calculates its value.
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
