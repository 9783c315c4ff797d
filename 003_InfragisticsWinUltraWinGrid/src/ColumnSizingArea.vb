''' <summary>
''' ColumnSizingArea: where in a band a column can be sized with the mouse.
''' </summary>
Public Enum ColumnSizingArea
	[Default]
	CellsOnly
	EntireColumn
End Enum
