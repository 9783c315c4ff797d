''' <summary>
''' MergedCellStyle: when cells with equal values are merged.
''' </summary>
Public Enum MergedCellStyle
	[Default]
	Never
	OnlyWhenSorted
End Enum
