''' <summary>
''' RowConnectorStyle: the lines drawn between parent and child rows.
''' </summary>
Public Enum RowConnectorStyle
	[Default]
End Enum
