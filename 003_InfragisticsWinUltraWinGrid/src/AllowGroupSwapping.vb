''' <summary>
''' AllowGroupSwapping.
''' </summary>
Public Enum AllowGroupSwapping
	[Default]
	NotAllowed
	WithinBand
End Enum
