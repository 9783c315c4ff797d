''' <summary>
''' SiblingRow.
''' </summary>
Public Enum SiblingRow
	First
	Last
	[Next]
	Previous
End Enum
