''' <summary>
''' FilterOperatorDefaultValue: the operator a filter row cell starts with.
''' </summary>
Public Enum FilterOperatorDefaultValue
	[Default]
	Equals
	StartsWith
End Enum
