''' <summary>
''' CurrentCursor.
''' </summary>
Public Enum CurrentCursor
	None
	Valid
	Invalid
End Enum
