''' <summary>
''' ViewStyle: whether the grid shows one band or all of them.
''' </summary>
Public Enum ViewStyle
	SingleBand
	MultiBand
End Enum
