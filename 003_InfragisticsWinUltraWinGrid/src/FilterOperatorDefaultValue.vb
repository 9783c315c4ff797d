''' <summary>
''' FilterOperatorDefaultValue.
''' </summary>
Public Enum FilterOperatorDefaultValue
	[Default]
	Equals
	StartsWith
End Enum
