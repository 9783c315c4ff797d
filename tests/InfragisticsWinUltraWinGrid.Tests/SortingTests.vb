Public Class SortingTests

	<Fact>
	Public Sub TheSortIndicatorOrdersTheRows()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim qty As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Qty")

		qty.SortIndicator = SortIndicator.Descending
		Assert.Equal(New Object() {4, 3, 2, 1}, GridFixture.ColumnValues(grid, "Qty"))
		Assert.Same(qty, grid.DisplayLayout.Bands(0).SortedColumns(0))

		qty.SortIndicator = SortIndicator.Ascending
		Assert.Equal(New Object() {1, 2, 3, 4}, GridFixture.ColumnValues(grid, "Qty"))

		qty.SortIndicator = SortIndicator.None
		Assert.Equal(New Object() {3, 1, 4, 2}, GridFixture.ColumnValues(grid, "Qty"))
	End Sub

	<Fact>
	Public Sub SortingASecondColumnReplacesTheFirstAndNullsComeFirst()
		Dim table As DataTable = GridFixture.NewItemsTable()
		table.Rows(2)("Name") = DBNull.Value
		Dim grid As UltraGrid = GridFixture.BindGrid(table)
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)

		band.Columns("Qty").SortIndicator = SortIndicator.Descending
		band.Columns("Name").SortIndicator = SortIndicator.Ascending

		Assert.Equal(1, band.SortedColumns.Count)
		Assert.Equal(SortIndicator.None, band.Columns("Qty").SortIndicator)
		Assert.Equal(New Object() {DBNull.Value, "Apple", "Fig", "Pear"}, GridFixture.ColumnValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub ARowFollowsTheSortWhenItsValueChanges()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.DisplayLayout.Bands(0).Columns("Qty").SortIndicator = SortIndicator.Ascending

		grid.Rows(0).Cells("Qty").Value = 9

		Assert.Equal(New Object() {2, 3, 4, 9}, GridFixture.ColumnValues(grid, "Qty"))
	End Sub

End Class
