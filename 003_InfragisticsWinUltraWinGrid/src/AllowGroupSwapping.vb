''' <summary>
''' AllowGroupSwapping: where a group can be swapped to.
''' </summary>
Public Enum AllowGroupSwapping
	[Default]
	NotAllowed
End Enum
