''' <summary>
''' SortIndicator.
''' </summary>
Public Enum SortIndicator
	None
	Ascending
	Descending
	Disabled
End Enum
