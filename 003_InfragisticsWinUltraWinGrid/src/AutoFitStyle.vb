''' <summary>
''' AutoFitStyle.
''' </summary>
Public Enum AutoFitStyle
	None
	ResizeAllColumns
	ExtendLastColumn
End Enum
