''' <summary>
''' DataErrorSource: the operation that caused a data error.
''' </summary>
Public Enum DataErrorSource
	CellUpdate
	RowUpdate
	RowAdd
	RowDelete
	Unspecified
End Enum
