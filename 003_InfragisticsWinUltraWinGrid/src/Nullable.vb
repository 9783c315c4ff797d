''' <summary>
''' Nullable: how a column stores an empty value.
''' </summary>
Public Enum Nullable
	Automatic
	[Nothing]
	Disallow
End Enum
