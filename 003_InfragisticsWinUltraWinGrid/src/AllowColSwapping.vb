''' <summary>
''' AllowColSwapping: where a column can be swapped to.
''' </summary>
Public Enum AllowColSwapping
	[Default]
	NotAllowed
	WithinGroup
End Enum
