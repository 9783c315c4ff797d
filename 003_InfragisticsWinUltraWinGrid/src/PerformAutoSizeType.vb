''' <summary>
''' PerformAutoSizeType.
''' </summary>
Public Enum PerformAutoSizeType
	None
	VisibleRows
	AllRowsInBand
End Enum
