''' <summary>
''' ScrollBounds: how far the rows can be scrolled.
''' </summary>
Public Enum ScrollBounds
	ScrollToLastItem
	ScrollToFill
End Enum
