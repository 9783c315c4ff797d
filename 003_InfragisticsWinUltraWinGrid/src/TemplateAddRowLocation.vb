''' <summary>
''' TemplateAddRowLocation.
''' </summary>
Public Enum TemplateAddRowLocation
	None
	Top
	Bottom
End Enum
