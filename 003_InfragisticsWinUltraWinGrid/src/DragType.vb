''' <summary>
''' DragType.
''' </summary>
Public Enum DragType
	Bitmap
	Window
End Enum
