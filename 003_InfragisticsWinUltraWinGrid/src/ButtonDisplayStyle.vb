''' <summary>
''' ButtonDisplayStyle: when a cell's buttons are shown.
''' </summary>
Public Enum ButtonDisplayStyle
	OnMouseEnter
	Always
	OnCellActivate
	OnRowActivate
End Enum
