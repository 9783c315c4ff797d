''' <summary>
''' ShowExpansionIndicator.
''' </summary>
Public Enum ShowExpansionIndicator
	[Default]
	Always
	Never
End Enum
