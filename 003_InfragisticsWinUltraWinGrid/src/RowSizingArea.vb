''' <summary>
''' RowSizingArea: where rows can be sized with the mouse.
''' </summary>
Public Enum RowSizingArea
	[Default]
	RowSelectorsOnly
End Enum
