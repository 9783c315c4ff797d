''' <summary>
''' UseScrollWindow.
''' </summary>
Public Enum UseScrollWindow
	None
	VerticalOnly
	HorizontalOnly
	Both
End Enum
