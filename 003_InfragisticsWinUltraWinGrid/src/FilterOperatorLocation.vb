''' <summary>
''' FilterOperatorLocation.
''' </summary>
Public Enum FilterOperatorLocation
	[Default]
	WithOperand
	AboveOperand
	Hidden
End Enum
