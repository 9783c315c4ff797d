''' <summary>
''' DataErrorSource: the operation that caused a data error.
''' </summary>
Public Enum DataErrorSource
	RowDelete
	CellUpdate
End Enum
