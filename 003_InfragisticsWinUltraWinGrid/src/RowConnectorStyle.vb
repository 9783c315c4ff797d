''' <summary>
''' RowConnectorStyle.
''' </summary>
Public Enum RowConnectorStyle
	[Default]
	None
	Dotted
	Dashed
	Solid
End Enum
