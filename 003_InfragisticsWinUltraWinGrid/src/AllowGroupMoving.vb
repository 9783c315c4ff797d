''' <summary>
''' AllowGroupMoving: where a group can be moved to.
''' </summary>
Public Enum AllowGroupMoving
	[Default]
	NotAllowed
	WithinBand
End Enum
