''' <summary>
''' ForceActive: whether a cell's appearance is resolved as if it were active.
''' </summary>
Public Enum ForceActive
	None
	ForceYes
	RowCell
End Enum
