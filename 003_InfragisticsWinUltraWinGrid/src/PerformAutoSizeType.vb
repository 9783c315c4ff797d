''' <summary>
''' PerformAutoSizeType: which rows a column is sized to fit.
''' </summary>
Public Enum PerformAutoSizeType
	None
	VisibleRows
	AllRowsInBand
End Enum
