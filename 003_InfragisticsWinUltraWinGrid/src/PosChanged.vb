''' <summary>
''' PosChanged: how a column's position changed.
''' </summary>
Public Enum PosChanged
	Moved
	Sized
	Swapped
End Enum
