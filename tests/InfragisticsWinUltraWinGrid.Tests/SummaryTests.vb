Public Class SummaryTests

	<Fact>
	Public Sub TheBuiltInCalculatorsSummarizeTheRows()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		Dim qty As UltraGridColumn = band.Columns("Qty")
		Dim price As UltraGridColumn = band.Columns("Price")

		band.Summaries.Add("sum", SummaryType.Sum, qty)
		band.Summaries.Add("avg", SummaryType.Average, price)
		band.Summaries.Add("min", SummaryType.Minimum, price)
		band.Summaries.Add("max", SummaryType.Maximum, qty)
		band.Summaries.Add("count", SummaryType.Count, qty)

		Dim values As SummaryValuesCollection = grid.Rows.SummaryValues
		Assert.Equal(10D, Convert.ToDecimal(values("sum").Value))
		Assert.Equal(1.8125D, Convert.ToDecimal(values("avg").Value))
		Assert.Equal(0.5D, Convert.ToDecimal(values("min").Value))
		Assert.Equal(4, Convert.ToInt32(values("max").Value))
		Assert.Equal(4, Convert.ToInt32(values("count").Value))
	End Sub

	<Fact>
	Public Sub MaximumAndMinimumCompareTheFirstValueInTheColumnsType()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		' An unbound Decimal column whose cells hold Integers.
		Dim score As UltraGridColumn = band.Columns.Add("Score")
		score.DataType = GetType(Decimal)
		Dim scores() As Integer = {9, 10, 12, 15}
		For i As Integer = 0 To scores.Length - 1
			grid.Rows(i).Cells("Score").Value = scores(i)
		Next

		band.Summaries.Add("max", SummaryType.Maximum, score)
		band.Summaries.Add("min", SummaryType.Minimum, score)

		Assert.Equal(15D, grid.Rows.SummaryValues("max").Value)
		Assert.Equal(9D, grid.Rows.SummaryValues("min").Value)
	End Sub

#Disable Warning BC40000 ' Hidden is obsolete, but still read from stored layouts.
	<Fact>
	Public Sub HidingASummaryTakesItOffTheBottomAndResettingPutsItBack()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		Dim summary As SummarySettings = band.Summaries.Add("sum", SummaryType.Sum, band.Columns("Qty"))
		Assert.False(summary.Hidden)

		summary.Hidden = True
		Assert.True(summary.Hidden)
		Assert.Equal(SummaryDisplayAreas.None, summary.SummaryDisplayAreaResolved And SummaryDisplayAreas.Bottom)

		summary.ResetHidden()
		Assert.False(summary.Hidden)
		Assert.Equal(SummaryDisplayAreas.Bottom, summary.SummaryDisplayAreaResolved And SummaryDisplayAreas.Bottom)
	End Sub
#Enable Warning BC40000

	<Fact>
	Public Sub NullCellsAddNothingToTheSummaries()
		Dim table As DataTable = GridFixture.NewItemsTable()
		table.Rows(0)("Qty") = DBNull.Value
		Dim grid As UltraGrid = GridFixture.BindGrid(table)
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		Dim qty As UltraGridColumn = band.Columns("Qty")

		band.Summaries.Add("sum", SummaryType.Sum, qty)
		band.Summaries.Add("avg", SummaryType.Average, qty)
		band.Summaries.Add("min", SummaryType.Minimum, qty)

		Dim values As SummaryValuesCollection = grid.Rows.SummaryValues
		' The null adds nothing to the sum, still counts in the average's divisor, and is
		' skipped by the minimum.
		Assert.Equal(7D, Convert.ToDecimal(values("sum").Value))
		Assert.Equal(1.75D, Convert.ToDecimal(values("avg").Value))
		Assert.Equal(1, Convert.ToInt32(values("min").Value))
	End Sub

	''' <summary>
	''' Multiplies the values: a calculator of the test's own.
	''' </summary>
	Private Class ProductCalculator
		Implements ICustomSummaryCalculator

		Private product As Decimal

		Public Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
			Me.product = 1D
		End Sub

		Public Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
			Me.product *= Convert.ToDecimal(row.GetCellValue(summarySettings.SourceColumn))
		End Sub

		Public Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
			Return Me.product
		End Function
	End Class

	<Fact>
	Public Sub ACustomCalculatorComputesItsSummary()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)

		band.Summaries.Add("product", SummaryType.Custom, New ProductCalculator(), band.Columns("Qty"), SummaryPosition.UseSummaryPositionColumn, Nothing)

		Assert.Equal(24D, grid.Rows.SummaryValues("product").Value)
	End Sub

	<Fact>
	Public Sub ACustomSummaryWithoutCalculatorIsRefused()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)

		Assert.Throws(Of ArgumentException)(Function() band.Summaries.Add("none", SummaryType.Custom, band.Columns("Qty")))
	End Sub

	<Fact>
	Public Sub ChangingACellRaisesSummaryValueChanged()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		band.Summaries.Add("sum", SummaryType.Sum, band.Columns("Qty"))
		Dim sum As SummaryValue = grid.Rows.SummaryValues("sum")
		Assert.Equal(10D, sum.Value)
		Dim changed As New List(Of Object)
		AddHandler grid.SummaryValueChanged, Sub(sender As Object, e As SummaryValueChangedEventArgs) changed.Add(e.SummaryValue.Value)

		grid.Rows(0).Cells("Qty").Value = 13

		Assert.Equal(New Object() {20D}, changed.ToArray())
	End Sub

	<Fact>
	Public Sub RowsThatFiltersHideAreNotSummarized()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		band.Summaries.Add("sum", SummaryType.Sum, band.Columns("Qty"))

		band.ColumnFilters("Qty").FilterConditions.Add(FilterComparisionOperator.GreaterThan, 2)

		Assert.Equal(7D, grid.Rows.SummaryValues("sum").Value)
	End Sub

End Class
