''' <summary>
''' GroupByMode: what rows are grouped by.
''' </summary>
Public Enum GroupByMode
	[Default]
	Value
End Enum
