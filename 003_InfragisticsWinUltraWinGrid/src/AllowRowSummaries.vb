''' <summary>
''' AllowRowSummaries: whether, and with which summaries, a person can add summaries to a column.
''' </summary>
Public Enum AllowRowSummaries
	[Default]
	[False]
	[True]
	SingleSummary
	BasedOnDataType
	SingleSummaryBasedOnDataType
End Enum
