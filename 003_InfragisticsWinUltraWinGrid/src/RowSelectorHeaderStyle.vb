''' <summary>
''' RowSelectorHeaderStyle: how the area above the row selectors is drawn.
''' </summary>
Public Enum RowSelectorHeaderStyle
	[Default]
	ExtendFirstColumn
End Enum
