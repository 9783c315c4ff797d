''' <summary>
''' PosChanged.
''' </summary>
Public Enum PosChanged
	Moved
	Sized
	Swapped
End Enum
