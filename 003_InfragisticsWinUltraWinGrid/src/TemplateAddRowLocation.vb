''' <summary>
''' TemplateAddRowLocation: where the template add-row is shown.
''' </summary>
Public Enum TemplateAddRowLocation
	None
	Top
	Bottom
End Enum
