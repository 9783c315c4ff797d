''' <summary>
''' RowLayoutSizing: how items of a row layout can be sized.
''' </summary>
Public Enum RowLayoutSizing
	None
	Horizontal
	Vertical
	Both
End Enum
