''' <summary>
''' LoadStyle.
''' </summary>
Public Enum LoadStyle
	PreloadRows
	LoadOnDemand
End Enum
