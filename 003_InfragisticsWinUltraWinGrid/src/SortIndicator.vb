''' <summary>
''' SortIndicator: how a column is sorted.
''' </summary>
Public Enum SortIndicator
	None
	Ascending
	Descending
	Disabled
End Enum
