''' <summary>
''' RowFilterMode.
''' </summary>
Public Enum RowFilterMode
	[Default]
	AllRowsInBand
	SiblingRowsOnly
End Enum
