''' <summary>
''' DragType: how a dragged item is shown.
''' </summary>
Public Enum DragType
	Bitmap
	Window
End Enum
