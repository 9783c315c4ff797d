''' <summary>
''' CardStyle: how a band shown as cards lays out its labels.
''' </summary>
Public Enum CardStyle
	Compressed
	MergedLabels
	StandardLabels
	VariableHeight
End Enum
