''' <summary>
''' NavigateType.
''' </summary>
Public Enum NavigateType
	First
	Last
	[Next]
	Prev
	Above
	Below
	Topmost
	Bottommost
End Enum
