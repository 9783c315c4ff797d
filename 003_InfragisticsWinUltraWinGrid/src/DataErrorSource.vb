''' <summary>
''' DataErrorSource.
''' </summary>
Public Enum DataErrorSource
	CellUpdate
	RowUpdate
	RowAdd
	RowDelete
	Unspecified
End Enum
