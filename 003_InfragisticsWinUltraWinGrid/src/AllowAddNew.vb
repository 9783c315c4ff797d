''' <summary>
''' AllowAddNew.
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
