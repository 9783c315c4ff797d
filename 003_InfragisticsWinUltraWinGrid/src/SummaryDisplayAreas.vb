''' <summary>
''' SummaryDisplayAreas: where a summary's values are shown.
''' </summary>
<Flags()> _
Public Enum SummaryDisplayAreas
	None = 0
	Top = &H1
	TopFixed = &H2
	Bottom = &H4
	BottomFixed = &H8
	InGroupByRows = &H10
	GroupByRowsFooter = &H20
	[Default] = &H100000
End Enum
