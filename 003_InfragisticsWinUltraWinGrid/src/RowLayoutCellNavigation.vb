''' <summary>
''' RowLayoutCellNavigation.
''' </summary>
Public Enum RowLayoutCellNavigation
	[Default]
	Adjacent
End Enum
