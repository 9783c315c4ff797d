''' <summary>
''' FixedRowSortOrder.
''' </summary>
Public Enum FixedRowSortOrder
	[Default]
	Sorted
	FixOrder
End Enum
