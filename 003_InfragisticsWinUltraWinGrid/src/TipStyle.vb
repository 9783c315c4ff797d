''' <summary>
''' TipStyle: whether tool tips are shown.
''' </summary>
Public Enum TipStyle
	[Default]
	Show
	Hide
End Enum
