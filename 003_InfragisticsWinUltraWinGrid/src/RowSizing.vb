''' <summary>
''' RowSizing.
''' </summary>
Public Enum RowSizing
	[Default]
	Fixed
	Free
	Sychronized
End Enum
