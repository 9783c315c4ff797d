''' <summary>
''' CardStyle: how a band shown as cards lays out its labels.
''' </summary>
Public Enum CardStyle
	VariableHeight
End Enum
