''' <summary>
''' AddNewBoxStyle: how the add-new box shows the buttons of the bands.
''' </summary>
Public Enum AddNewBoxStyle
	[Default]
	Full
End Enum
