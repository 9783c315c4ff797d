''' <summary>
''' RowSizingArea.
''' </summary>
Public Enum RowSizingArea
	[Default]
	RowSelectorsOnly
	RowBordersOnly
	EntireRow
End Enum
