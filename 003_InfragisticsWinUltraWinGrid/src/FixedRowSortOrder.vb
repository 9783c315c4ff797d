''' <summary>
''' FixedRowSortOrder: whether fixed rows are sorted with the other rows.
''' </summary>
Public Enum FixedRowSortOrder
	[Default]
	Sorted
End Enum
