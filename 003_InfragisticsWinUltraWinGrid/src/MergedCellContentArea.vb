''' <summary>
''' MergedCellContentArea.
''' </summary>
Public Enum MergedCellContentArea
	[Default]
	EntireMergedCell
	VisibleRect
End Enum
