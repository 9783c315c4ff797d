''' <summary>
''' RowConnectorStyle: the lines drawn between parent and child rows.
''' </summary>
Public Enum RowConnectorStyle
	[Default]
	None
	Dotted
	Dashed
	Solid
End Enum
