''' <summary>
''' RowLayoutSizing.
''' </summary>
Public Enum RowLayoutSizing
	None
	Horizontal
	Vertical
	Both
End Enum
