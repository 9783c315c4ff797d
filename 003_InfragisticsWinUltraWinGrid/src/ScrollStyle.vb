''' <summary>
''' ScrollStyle.
''' </summary>
Public Enum ScrollStyle
	Deferred
	Immediate
End Enum
