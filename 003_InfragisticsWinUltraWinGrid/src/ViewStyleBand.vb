''' <summary>
''' ViewStyleBand.
''' </summary>
Public Enum ViewStyleBand
	Vertical
	Horizontal
	OutlookGroupBy
End Enum
