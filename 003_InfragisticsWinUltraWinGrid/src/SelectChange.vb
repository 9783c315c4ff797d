''' <summary>
''' SelectChange.
''' </summary>
Public Enum SelectChange
	Row
	Cell
	Col
	Group
End Enum
