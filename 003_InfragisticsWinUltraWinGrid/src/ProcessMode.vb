''' <summary>
''' ProcessMode: when sorting or filtering is applied to the rows.
''' </summary>
Public Enum ProcessMode
	Lazy
End Enum
