''' <summary>
''' Computes a summary over rows: BeginCustomSummary starts it, AggregateCustomSummary takes each
''' row in turn and EndCustomSummary returns the result.
''' </summary>
Public Interface ICustomSummaryCalculator

	Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection)

	Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow)

	Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object

End Interface
