''' <summary>
''' UpdateMode.
''' </summary>
Public Enum UpdateMode
	OnRowChange
	OnCellChange
	OnRowChangeOrLostFocus
	OnCellChangeOrLostFocus
	OnUpdate
End Enum
