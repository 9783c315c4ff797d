''' <summary>
''' DragType: how a dragged item is shown.
''' </summary>
Public Enum DragType
	Bitmap
End Enum
