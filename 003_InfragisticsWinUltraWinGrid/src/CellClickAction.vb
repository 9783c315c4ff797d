''' <summary>
''' CellClickAction: what clicking a cell does.
''' </summary>
Public Enum CellClickAction
	[Default]
	Edit
	RowSelect
	EditAndSelectText
End Enum
