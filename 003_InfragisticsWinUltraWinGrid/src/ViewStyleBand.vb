''' <summary>
''' ViewStyleBand: how a band's rows are laid out.
''' </summary>
Public Enum ViewStyleBand
	Vertical
	Horizontal
	OutlookGroupBy
End Enum
