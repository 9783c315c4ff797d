''' <summary>
''' ChildRow: which child row to return.
''' </summary>
Public Enum ChildRow
	First
	Last
End Enum
