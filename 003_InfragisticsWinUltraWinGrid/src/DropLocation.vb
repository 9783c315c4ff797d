''' <summary>
''' DropLocation: where a dragged item is dropped relative to the item under it.
''' </summary>
Public Enum DropLocation
	None
	Before
	After
End Enum
