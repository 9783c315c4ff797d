''' <summary>
''' RowScrollAction: how a row scroll region scrolls.
''' </summary>
Public Enum RowScrollAction
	LineUp
	LineDown
	Top
End Enum
