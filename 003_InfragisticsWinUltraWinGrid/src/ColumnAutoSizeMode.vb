''' <summary>
''' ColumnAutoSizeMode: which rows a column sizes itself to fit when auto-sized.
''' </summary>
Public Enum ColumnAutoSizeMode
	[Default]
	None
	VisibleRows
End Enum
