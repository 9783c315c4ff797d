''' <summary>
''' SelectType: how many items can be selected.
''' </summary>
Public Enum SelectType
	[Default]
	Extended
End Enum
