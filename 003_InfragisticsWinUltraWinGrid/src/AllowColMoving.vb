''' <summary>
''' AllowColMoving.
''' </summary>
Public Enum AllowColMoving
	[Default]
	NotAllowed
	WithinBand
	WithinGroup
End Enum
