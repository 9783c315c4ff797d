''' <summary>
''' NewBandLoadStyle.
''' </summary>
Public Enum NewBandLoadStyle
	Show
	Hide
End Enum
