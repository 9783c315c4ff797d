''' <summary>
''' What a header's dimensions are measured from: the start of the band's columns, or the
''' grid's display (taking the column scroll region's scroll position in).
''' </summary>
Friend Enum DimOriginBase
	Absolute
	OnScreen
End Enum
