''' <summary>
''' MergedCellStyle.
''' </summary>
Public Enum MergedCellStyle
	[Default]
	Never
	OnlyWhenSorted
	Always
End Enum
