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

	''' <summary>
	''' A click on a header sorts by its column, ascending then descending, and the header shows
	''' the indicator; with HeaderClickAction Select a click does not sort.
	''' </summary>
	<Fact>
	Public Sub ClickingAHeaderSortsByItsColumnAndShowsTheIndicator()
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(400, 200)
		Dim qty As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Qty")
		Dim indicatorPixels As Func(Of Integer) = Function()
													  Dim header As Rectangle = grid.GetCellRectangle(grid.Rows(0), qty)
													  Dim count As Integer = 0
													  Using image As New Bitmap(grid.Width, grid.Height)
														  grid.DrawToBitmap(image, New Rectangle(Point.Empty, image.Size))
														  For x As Integer = header.Right - 14 To header.Right - 2
															  For y As Integer = 2 To header.Height - 3
																  If image.GetPixel(x, y).GetBrightness() < 0.3F Then count += 1
															  Next
														  Next
													  End Using
													  Return count
												  End Function
		Assert.Equal(0, indicatorPixels())

		grid.ClickHeader(qty)
		Assert.Equal(New Object() {1, 2, 3, 4}, GridFixture.ColumnValues(grid, "Qty"))
		Assert.True(indicatorPixels() > 0)
		grid.ClickHeader(qty)
		Assert.Equal(New Object() {4, 3, 2, 1}, GridFixture.ColumnValues(grid, "Qty"))

		grid.DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select
		grid.ClickHeader(qty)
		Assert.Equal(SortIndicator.Descending, qty.SortIndicator)
	End Sub

	''' <summary>
	''' A click on a second header (single sort mode) sorts by that column alone.
	''' </summary>
	<Fact>
	Public Sub ClickingASecondHeaderSortsByItsColumnAlone()
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(400, 200)
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)

		grid.ClickHeader(band.Columns("Qty"))
		grid.ClickHeader(band.Columns("Name"))

		Assert.Equal(New Object() {"Apple", "Fig", "Pear", "Plum"}, GridFixture.ColumnValues(grid, "Name"))
		Assert.Equal(SortIndicator.None, band.Columns("Qty").SortIndicator)
	End Sub

End Class
