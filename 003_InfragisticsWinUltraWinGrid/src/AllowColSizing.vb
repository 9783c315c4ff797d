''' <summary>
''' AllowColSizing.
''' </summary>
Public Enum AllowColSizing
	[Default]
	None
	Free
	Synchronized
End Enum
