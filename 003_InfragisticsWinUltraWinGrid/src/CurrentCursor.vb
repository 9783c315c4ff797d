''' <summary>
''' CurrentCursor: the cursor shown while something is dragged.
''' </summary>
Public Enum CurrentCursor
	None
	Valid
	Invalid
End Enum
