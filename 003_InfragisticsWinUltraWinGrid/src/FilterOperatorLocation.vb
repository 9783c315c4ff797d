''' <summary>
''' FilterOperatorLocation: where a filter row cell shows its operator.
''' </summary>
Public Enum FilterOperatorLocation
	[Default]
	WithOperand
	AboveOperand
	Hidden
End Enum
