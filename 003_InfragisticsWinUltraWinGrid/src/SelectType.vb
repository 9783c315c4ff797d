''' <summary>
''' SelectType.
''' </summary>
Public Enum SelectType
	[Default]
	None
	[Single]
	Extended
End Enum
