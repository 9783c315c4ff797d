''' <summary>
''' AllowGroupMoving.
''' </summary>
Public Enum AllowGroupMoving
	[Default]
	NotAllowed
	WithinBand
End Enum
