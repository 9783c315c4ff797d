''' <summary>
''' ChildRow.
''' </summary>
Public Enum ChildRow
	First
	Last
End Enum
