''' <summary>
''' RowSizing: how rows can be sized.
''' </summary>
Public Enum RowSizing
	[Default]
	Fixed
	Free
	Sychronized
End Enum
