''' <summary>
''' RowArea: the part of a row that was clicked.
''' </summary>
Public Enum RowArea
	Cell
End Enum
