''' <summary>
''' SelectChange: what kind of item's selection changes.
''' </summary>
Public Enum SelectChange
	Col
	Group
End Enum
