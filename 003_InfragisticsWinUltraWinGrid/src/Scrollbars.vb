''' <summary>
''' Scrollbars.
''' </summary>
Public Enum Scrollbars
	Automatic
	None
	Horizontal
	Vertical
	Both
End Enum
