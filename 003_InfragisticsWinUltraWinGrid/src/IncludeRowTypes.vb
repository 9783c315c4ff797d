''' <summary>
''' IncludeRowTypes: which rows a navigation includes.
''' </summary>
Public Enum IncludeRowTypes
	DataRowsOnly
	SpecialRows
End Enum
