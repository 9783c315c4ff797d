''' <summary>
''' AllowAddNew: whether and how rows can be added to a band.
''' </summary>
Public Enum AllowAddNew
	[Default]
	No
	Yes
	TabRepeat
	FixedAddRowOnTop
	FixedAddRowOnBottom
	TemplateOnTop
	TemplateOnBottom
	TemplateOnTopWithTabRepeat
End Enum
