''' <summary>
''' MergedCellContentArea: the area a merged cell draws its content in.
''' </summary>
Public Enum MergedCellContentArea
	[Default]
	EntireMergedCell
	VisibleRect
End Enum
