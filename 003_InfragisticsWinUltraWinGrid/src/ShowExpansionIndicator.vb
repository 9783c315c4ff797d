''' <summary>
''' ShowExpansionIndicator: when rows show their expansion indicator.
''' </summary>
Public Enum ShowExpansionIndicator
	[Default]
	Always
	Never
End Enum
