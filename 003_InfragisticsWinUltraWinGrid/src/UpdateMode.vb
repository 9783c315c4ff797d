''' <summary>
''' UpdateMode: when changes are written to the data source.
''' </summary>
Public Enum UpdateMode
	OnRowChange
	OnCellChange
	OnRowChangeOrLostFocus
	OnCellChangeOrLostFocus
	OnUpdate
End Enum
