''' <summary>
''' NewColumnLoadStyle.
''' </summary>
Public Enum NewColumnLoadStyle
	Show
	Hide
End Enum
