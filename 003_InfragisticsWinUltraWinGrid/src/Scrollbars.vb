''' <summary>
''' Scrollbars: which scroll bars are shown.
''' </summary>
Public Enum Scrollbars
	Automatic
	None
	Horizontal
	Vertical
	Both
End Enum
