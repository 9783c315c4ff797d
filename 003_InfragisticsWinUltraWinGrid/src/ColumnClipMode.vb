''' <summary>
''' ColumnClipMode.
''' </summary>
Public Enum ColumnClipMode
	[Default]
	RepeatClippedColumns
	ExcludeClippedColumns
End Enum
