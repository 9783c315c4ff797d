''' <summary>
''' The dialog in which a person picks the summaries of a column; BeforeSummaryDialog
''' hands it to its handlers.
''' </summary>
Public Class SummaryDialog
	Inherits Form

End Class
