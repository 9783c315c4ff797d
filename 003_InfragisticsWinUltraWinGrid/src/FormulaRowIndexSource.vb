''' <summary>
''' FormulaRowIndexSource: which index of a row a formula's row index refers to.
''' </summary>
Public Enum FormulaRowIndexSource
	[Default]
	VisibleIndex
	ListIndex
	RowIndex
End Enum
