''' <summary>
''' RowLayoutItemResizeType: what changed when a row-layout item was resized.
''' </summary>
Public Enum RowLayoutItemResizeType
	SizeChange
	SpanXChange
	SpanYChange
	LabelSpanChange
End Enum
