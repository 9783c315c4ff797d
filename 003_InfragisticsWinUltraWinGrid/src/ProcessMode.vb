''' <summary>
''' ProcessMode.
''' </summary>
Public Enum ProcessMode
	Synchronous
	Lazy
End Enum
