''' <summary>
''' ProcessMode: when sorting or filtering is applied to the rows.
''' </summary>
Public Enum ProcessMode
	Synchronous
	Lazy
End Enum
