''' <summary>
''' RowScrollAction.
''' </summary>
Public Enum RowScrollAction
	LineUp
	LineDown
	PageUp
	PageDown
	Top
	Bottom
End Enum
