''' <summary>
''' RowFilterMode: which rows a column filter applies to.
''' </summary>
Public Enum RowFilterMode
	[Default]
	AllRowsInBand
	SiblingRowsOnly
End Enum
