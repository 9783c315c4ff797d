''' <summary>
''' LabelPosition.
''' </summary>
Public Enum LabelPosition
	[Default]
	None
	Top
	Bottom
	Left
	Right
	LabelOnly
End Enum
