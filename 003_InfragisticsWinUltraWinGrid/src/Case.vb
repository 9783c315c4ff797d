''' <summary>
''' Case: the case a column's text is shown and edited in.
''' </summary>
Public Enum [Case]
	Unchanged
	Upper
	Lower
End Enum
