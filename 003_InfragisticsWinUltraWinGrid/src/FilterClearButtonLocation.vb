''' <summary>
''' FilterClearButtonLocation: where the filter row shows its clear buttons.
''' </summary>
Public Enum FilterClearButtonLocation
	[Default]
	Row
	Cell
	RowAndCell
End Enum
