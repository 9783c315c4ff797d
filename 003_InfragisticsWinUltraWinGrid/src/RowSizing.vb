''' <summary>
''' RowSizing: how rows can be sized.
''' </summary>
Public Enum RowSizing
	[Default]
	Fixed
	Sychronized
End Enum
