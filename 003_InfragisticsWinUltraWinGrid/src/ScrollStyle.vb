''' <summary>
''' ScrollStyle: when the rows follow the scroll thumb.
''' </summary>
Public Enum ScrollStyle
	Deferred
	Immediate
End Enum
