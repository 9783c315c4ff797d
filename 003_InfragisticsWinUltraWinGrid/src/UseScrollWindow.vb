''' <summary>
''' UseScrollWindow: which scrolling moves the drawn rows instead of redrawing them.
''' </summary>
Public Enum UseScrollWindow
	None
	VerticalOnly
	HorizontalOnly
	Both
End Enum
