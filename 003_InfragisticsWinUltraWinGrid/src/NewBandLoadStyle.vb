''' <summary>
''' NewBandLoadStyle: whether bands that a loaded layout lacks are shown.
''' </summary>
Public Enum NewBandLoadStyle
	Show
	Hide
End Enum
