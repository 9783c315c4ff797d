''' <summary>
''' ShowExpansionIndicator: when rows show their expansion indicator.
''' </summary>
Public Enum ShowExpansionIndicator
	[Default]
End Enum
