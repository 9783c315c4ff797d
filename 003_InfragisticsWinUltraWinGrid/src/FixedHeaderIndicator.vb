''' <summary>
''' FixedHeaderIndicator.
''' </summary>
Public Enum FixedHeaderIndicator
	[Default]
	Button
	None
End Enum
