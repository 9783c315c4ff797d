''' <summary>
''' The row that shows the summaries of a rows collection.
''' </summary>
Friend Class UltraGridSummaryRow
	Inherits UltraGridSpecialRowBase

	Friend Sub New(ByVal parentCollection As RowsCollection)
		MyBase.New(parentCollection)
	End Sub

	''' <summary>
	''' Whether the summary footer of group-by rows lines up with the group-by row: only when the
	''' rows are group-by rows.
	''' </summary>
	Friend Shared Function ShouldLeftAlignGroupByRowsFooter(ByVal context As SummaryDisplayAreaContext, ByVal rows As RowsCollection) As Boolean
		Return Not rows Is Nothing AndAlso rows.IsGroupByRows
	End Function

End Class
