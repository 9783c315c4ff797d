''' <summary>
''' SiblingRow: which sibling row to return.
''' </summary>
Public Enum SiblingRow
	First
	Last
	[Next]
	Previous
End Enum
