''' <summary>
''' GroupByMode.
''' </summary>
Public Enum GroupByMode
	[Default]
	Value
End Enum
