''' <summary>
''' AllowColMoving: where a column can be moved to.
''' </summary>
Public Enum AllowColMoving
	[Default]
	WithinBand
End Enum
