''' <summary>
''' CardStyle.
''' </summary>
Public Enum CardStyle
	Compressed
	MergedLabels
	StandardLabels
	VariableHeight
End Enum
