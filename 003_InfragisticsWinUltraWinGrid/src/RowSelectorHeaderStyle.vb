''' <summary>
''' RowSelectorHeaderStyle.
''' </summary>
Public Enum RowSelectorHeaderStyle
	[Default]
	None
	SeparateElement
	ExtendFirstColumn
End Enum
