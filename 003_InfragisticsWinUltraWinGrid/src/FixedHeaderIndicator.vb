''' <summary>
''' FixedHeaderIndicator: whether headers show the indicator that fixes them.
''' </summary>
Public Enum FixedHeaderIndicator
	[Default]
	Button
	None
End Enum
