''' <summary>
''' XsdConstraintFlags: which constraints of a column came from an XSD schema.
''' </summary>
<Flags()> _
Public Enum XsdConstraintFlags
	None = 0
	MaxLength = &H1
	MinLength = &H2
	RegexPattern = &H4
	MaxInclusive = &H8
	MaxExclusive = &H10
	MinInclusive = &H20
	MinExclusive = &H40
	Enumeration = &H80
	FixedValue = &H100
	DefaultValue = &H200
	Nullable = &H400
End Enum
