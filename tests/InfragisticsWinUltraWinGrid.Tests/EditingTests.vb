''' <summary>
''' What a person does to the rows and cells of a grid: select, delete, edit, move.
''' </summary>
Public Class EditingTests

	<Fact>
	Public Sub ARowSelectorClickSelectsTheRowAndDeleteDeletesIt()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UserGrid = GridFixture.BindGrid(table)
		grid.Size = New Size(400, 200)
		Dim deleting As UltraGridRow() = Nothing
		AddHandler grid.BeforeRowsDeleted, Sub(sender As Object, e As BeforeRowsDeletedEventArgs)
											   deleting = e.Rows
											   e.DisplayPromptMsg = False
										   End Sub
		Dim apple As UltraGridRow = grid.Rows(1)

		grid.ClickRowSelector(apple)
		Assert.Equal(New UltraGridRow() {apple}, grid.Selected.Rows.Cast(Of UltraGridRow)().ToArray())
		Assert.Same(apple, grid.ActiveRow)
		grid.Press(Keys.Delete)

		Assert.Equal(New UltraGridRow() {apple}, deleting)
		Assert.Equal(New Object() {"Pear", "Plum", "Fig"}, GridFixture.ColumnValues(grid, "Name"))
		Assert.Equal(3, table.Select().Length)
		Assert.Equal(0, grid.Selected.Rows.Count)
	End Sub

	<Fact>
	Public Sub TheBeforeDeleteEventOrTheBandCanKeepTheRows()
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(400, 200)
		Dim cancel As Boolean = True
		AddHandler grid.BeforeRowsDeleted, Sub(sender As Object, e As BeforeRowsDeletedEventArgs)
											   e.DisplayPromptMsg = False
											   e.Cancel = cancel
										   End Sub
		grid.ClickRowSelector(grid.Rows(0))
		grid.Press(Keys.Delete)
		Assert.Equal(4, grid.Rows.Count)

		cancel = False
		grid.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
		grid.Press(Keys.Delete)
		Assert.Equal(4, grid.Rows.Count)
	End Sub

End Class
