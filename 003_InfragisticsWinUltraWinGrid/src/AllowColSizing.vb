''' <summary>
''' AllowColSizing: how columns can be sized with the mouse.
''' </summary>
Public Enum AllowColSizing
	[Default]
	None
	Free
	Synchronized
End Enum
