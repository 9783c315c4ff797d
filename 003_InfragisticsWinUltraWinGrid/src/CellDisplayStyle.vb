''' <summary>
''' CellDisplayStyle.
''' </summary>
Public Enum CellDisplayStyle
	[Default]
	FullEditorDisplay
	UseSpecified
End Enum
