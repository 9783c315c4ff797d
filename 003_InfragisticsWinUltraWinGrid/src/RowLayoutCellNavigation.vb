''' <summary>
''' RowLayoutCellNavigation: how arrow keys move between cells in a row layout.
''' </summary>
Public Enum RowLayoutCellNavigation
	[Default]
	Adjacent
End Enum
