''' <summary>
''' ButtonDisplayStyle.
''' </summary>
Public Enum ButtonDisplayStyle
	OnMouseEnter
	Always
	OnCellActivate
	OnRowActivate
End Enum
