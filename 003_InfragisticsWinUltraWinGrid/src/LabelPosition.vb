''' <summary>
''' LabelPosition: where a column's label is placed in a row layout.
''' </summary>
Public Enum LabelPosition
	[Default]
	Top
	Bottom
	Left
	Right
	LabelOnly
End Enum
