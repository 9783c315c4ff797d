''' <summary>
''' AutoFitStyle: how columns are sized to fit the grid's width.
''' </summary>
Public Enum AutoFitStyle
	None
	ResizeAllColumns
	ExtendLastColumn
End Enum
