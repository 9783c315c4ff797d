''' <summary>
''' HeaderClickAction: what clicking a header does.
''' </summary>
Public Enum HeaderClickAction
	[Default]
	[Select]
	SortSingle
	SortMulti
End Enum
