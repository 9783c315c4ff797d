''' <summary>
''' RefreshRow: what refreshing the rows does.
''' </summary>
Public Enum RefreshRow
	RefreshDisplay
End Enum
