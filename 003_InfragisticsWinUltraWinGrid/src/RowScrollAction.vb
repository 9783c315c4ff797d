''' <summary>
''' RowScrollAction: how a row scroll region scrolls.
''' </summary>
Public Enum RowScrollAction
	LineUp
	LineDown
	PageUp
	PageDown
	Top
	Bottom
End Enum
