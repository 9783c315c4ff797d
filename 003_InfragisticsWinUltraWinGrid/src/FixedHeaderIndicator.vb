''' <summary>
''' FixedHeaderIndicator: whether headers show the indicator that fixes them.
''' </summary>
Public Enum FixedHeaderIndicator
	[Default]
	None
End Enum
