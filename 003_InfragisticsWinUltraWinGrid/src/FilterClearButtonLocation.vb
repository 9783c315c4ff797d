''' <summary>
''' FilterClearButtonLocation.
''' </summary>
Public Enum FilterClearButtonLocation
	[Default]
	Row
	Cell
	RowAndCell
End Enum
