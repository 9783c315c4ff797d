''' <summary>
''' AllowRowSummaries.
''' </summary>
Public Enum AllowRowSummaries
	[Default]
	[False]
	[True]
	SingleSummary
	BasedOnDataType
	SingleSummaryBasedOnDataType
End Enum
