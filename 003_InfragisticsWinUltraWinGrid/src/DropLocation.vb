''' <summary>
''' DropLocation.
''' </summary>
Public Enum DropLocation
	None
	Before
	After
End Enum
