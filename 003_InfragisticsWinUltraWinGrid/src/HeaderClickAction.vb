''' <summary>
''' HeaderClickAction.
''' </summary>
Public Enum HeaderClickAction
	[Default]
	[Select]
	SortSingle
	SortMulti
End Enum
