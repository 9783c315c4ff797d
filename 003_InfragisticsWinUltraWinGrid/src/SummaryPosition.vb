''' <summary>
''' SummaryPosition.
''' </summary>
Public Enum SummaryPosition
	Left
	Center
	Right
	UseSummaryPositionColumn
End Enum
