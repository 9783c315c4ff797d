''' <summary>
''' MergedCellEvaluationType.
''' </summary>
Public Enum MergedCellEvaluationType
	[Default]
	MergeSameValue
	MergeSameText
End Enum
