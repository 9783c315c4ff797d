''' <summary>
''' AllowAddNew: whether and how rows can be added to a band.
''' </summary>
Public Enum AllowAddNew
	[Default]
	Yes
	TabRepeat
	TemplateOnTopWithTabRepeat
End Enum
