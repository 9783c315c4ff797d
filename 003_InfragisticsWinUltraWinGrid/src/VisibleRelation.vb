''' <summary>
''' VisibleRelation: the visible column to return relative to another.
''' </summary>
Public Enum VisibleRelation
	First
	Last
	[Next]
	Previous
End Enum
