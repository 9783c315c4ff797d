''' <summary>
''' NavigateType: which item to move to.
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
