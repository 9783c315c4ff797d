''' <summary>
''' MergedCellEvaluationType: what cells must share to be merged.
''' </summary>
Public Enum MergedCellEvaluationType
	[Default]
	MergeSameValue
	MergeSameText
End Enum
