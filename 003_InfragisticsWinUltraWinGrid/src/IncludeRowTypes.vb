''' <summary>
''' IncludeRowTypes: which rows a navigation includes.
''' </summary>
Public Enum IncludeRowTypes
	SpecialRows
End Enum
