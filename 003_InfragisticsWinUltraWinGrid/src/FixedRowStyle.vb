''' <summary>
''' FixedRowStyle.
''' </summary>
Public Enum FixedRowStyle
	[Default]
	Top
	Bottom
End Enum
