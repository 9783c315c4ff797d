''' <summary>
''' ColumnAutoSizeMode.
''' </summary>
Public Enum ColumnAutoSizeMode
	[Default]
	None
	VisibleRows
End Enum
