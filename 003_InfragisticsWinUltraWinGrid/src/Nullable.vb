''' <summary>
''' Nullable.
''' </summary>
Public Enum Nullable
	Automatic
	Null
	EmptyString
	Nothing
	Disallow
End Enum
