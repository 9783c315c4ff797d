''' <summary>
''' UltraGridState: the grid states a key action mapping requires or disallows.
''' </summary>
<Flags()> _
Public Enum UltraGridState
	Row = &H1
	Cell = &H2
	InEdit = &H4
End Enum
