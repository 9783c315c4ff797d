''' <summary>
''' IncludeRowTypes.
''' </summary>
Public Enum IncludeRowTypes
	DataRowsOnly
	SpecialRows
End Enum
