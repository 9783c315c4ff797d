''' <summary>
''' RowFilterAction: what happens to rows a filter excludes.
''' </summary>
Public Enum RowFilterAction
	[Default]
	HideFilteredOutRows
End Enum
