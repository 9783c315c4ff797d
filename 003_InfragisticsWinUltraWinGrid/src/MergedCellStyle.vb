''' <summary>
''' MergedCellStyle: when cells with equal values are merged.
''' </summary>
Public Enum MergedCellStyle
	[Default]
	Never
	OnlyWhenSorted
	Always
End Enum
