''' <summary>
''' AllowGroupSwapping: where a group can be swapped to.
''' </summary>
Public Enum AllowGroupSwapping
	[Default]
	NotAllowed
	WithinBand
End Enum
