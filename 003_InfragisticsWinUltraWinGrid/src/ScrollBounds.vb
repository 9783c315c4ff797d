''' <summary>
''' ScrollBounds.
''' </summary>
Public Enum ScrollBounds
	ScrollToLastItem
	ScrollToFill
End Enum
