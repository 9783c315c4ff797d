''' <summary>
''' SelectChange: what kind of item's selection changes.
''' </summary>
Public Enum SelectChange
	Row
	Cell
	Col
	Group
End Enum
