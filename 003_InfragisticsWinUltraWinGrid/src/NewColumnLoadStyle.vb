''' <summary>
''' NewColumnLoadStyle: whether columns that a loaded layout lacks are shown.
''' </summary>
Public Enum NewColumnLoadStyle
	Show
	Hide
End Enum
