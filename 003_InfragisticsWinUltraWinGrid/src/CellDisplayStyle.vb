''' <summary>
''' CellDisplayStyle: how much of a cell's editor is drawn when the cell is not in edit mode.
''' </summary>
Public Enum CellDisplayStyle
	[Default]
	FullEditorDisplay
	UseSpecified
End Enum
