''' <summary>
''' UpdateMode: when changes are written to the data source.
''' </summary>
Public Enum UpdateMode
	OnCellChangeOrLostFocus
End Enum
