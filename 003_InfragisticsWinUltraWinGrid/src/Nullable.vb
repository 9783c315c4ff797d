''' <summary>
''' Nullable: how a column stores an empty value.
''' </summary>
Public Enum Nullable
	Automatic
	Disallow
End Enum
