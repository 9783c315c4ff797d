''' <summary>
''' FixedRowStyle: where fixed rows are shown.
''' </summary>
Public Enum FixedRowStyle
	[Default]
	Top
	Bottom
End Enum
