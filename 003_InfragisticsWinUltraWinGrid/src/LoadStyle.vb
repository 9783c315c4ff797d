''' <summary>
''' LoadStyle: when rows are loaded from the data source.
''' </summary>
Public Enum LoadStyle
	PreloadRows
End Enum
