''' <summary>
''' SummaryPosition: where a summary's value is shown in the summary footer.
''' </summary>
Public Enum SummaryPosition
	Left
	Center
	Right
	UseSummaryPositionColumn
End Enum
