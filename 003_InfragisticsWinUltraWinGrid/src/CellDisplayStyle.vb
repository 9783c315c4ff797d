''' <summary>
''' CellDisplayStyle: how much of a cell's editor is drawn when the cell is not in edit mode.
''' FullEditorDisplay is 3: the column falls back to the style of value 3 when no level sets
''' one.
''' </summary>
Public Enum CellDisplayStyle
	[Default] = 0
	UseSpecified = 1
	FullEditorDisplay = 3
End Enum
