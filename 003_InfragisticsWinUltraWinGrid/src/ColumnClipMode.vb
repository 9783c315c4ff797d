''' <summary>
''' ColumnClipMode: how columns cut off at a printed page's edge are printed.
''' </summary>
Public Enum ColumnClipMode
	[Default]
End Enum
