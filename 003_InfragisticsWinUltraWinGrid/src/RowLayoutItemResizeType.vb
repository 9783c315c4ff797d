''' <summary>
''' RowLayoutItemResizeType.
''' </summary>
Public Enum RowLayoutItemResizeType
	SizeChange
	SpanXChange
	SpanYChange
	LabelSpanChange
End Enum
