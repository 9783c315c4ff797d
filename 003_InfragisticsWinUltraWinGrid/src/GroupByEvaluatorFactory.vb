''' <summary>
''' Gives a column the evaluator that decides which rows fall into the same group-by row.
''' </summary>
Friend NotInheritable Class GroupByEvaluatorFactory

	Private Sub New()
	End Sub

	''' <summary>
	''' Without an evaluator of its own a column groups its rows by equal cell values, which
	''' needs no evaluator object: Nothing.
	''' </summary>
	Friend Shared Function CreateEvaluator(ByVal column As UltraGridColumn) As IGroupByEvaluator
		Return Nothing
	End Function

End Class
