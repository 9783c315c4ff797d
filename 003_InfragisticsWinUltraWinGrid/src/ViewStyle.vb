''' <summary>
''' ViewStyle.
''' </summary>
Public Enum ViewStyle
	SingleBand
	MultiBand
End Enum
