''' <summary>
''' CellClickAction.
''' </summary>
Public Enum CellClickAction
	[Default]
	Edit
	RowSelect
	CellSelect
	EditAndSelectText
End Enum
