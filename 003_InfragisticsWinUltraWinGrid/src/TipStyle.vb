''' <summary>
''' TipStyle.
''' </summary>
Public Enum TipStyle
	[Default]
	Show
	Hide
End Enum
