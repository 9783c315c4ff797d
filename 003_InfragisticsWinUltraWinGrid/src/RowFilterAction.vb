''' <summary>
''' RowFilterAction.
''' </summary>
Public Enum RowFilterAction
	[Default]
	HideFilteredOutRows
	DisableFilteredOutRows
	AppearancesOnly
End Enum
