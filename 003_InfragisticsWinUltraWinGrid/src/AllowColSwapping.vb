''' <summary>
''' AllowColSwapping.
''' </summary>
Public Enum AllowColSwapping
	[Default]
	NotAllowed
	WithinBand
	WithinGroup
End Enum
