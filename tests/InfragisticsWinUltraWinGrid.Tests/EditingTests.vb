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

	''' <summary>
	''' The text box the cell's editor edits in, over the cell.
	''' </summary>
	Private Shared Function EditBox(ByVal grid As UltraGrid) As TextBox
		Return grid.Controls.OfType(Of TextBox)().Single(Function(box) box.Visible)
	End Function

	<Fact>
	Public Sub F2EditsTheActiveCellEnterCommitsItAndEscapeCancels()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UserGrid = GridFixture.BindGrid(table)
		grid.Size = New Size(400, 200)
		Dim qty As UltraGridCell = grid.Rows(0).Cells("Qty")

		grid.ClickAt(Point.Add(grid.GetCellRectangle(qty.Row, qty.Column).Location, New Size(3, 3)))
		Assert.Same(qty, grid.ActiveCell)
		grid.Press(Keys.F2)
		Assert.True(qty.IsInEditMode)
		Assert.Equal("3", EditBox(grid).Text)
		' While editing, the arrows belong to the text box.
		grid.Press(Keys.Right)
		Assert.Same(qty, grid.ActiveCell)
		EditBox(grid).Text = "8"
		grid.Press(Keys.Enter)

		Assert.False(qty.IsInEditMode)
		Assert.Equal(8, table.Rows(0)("Qty"))

		grid.Press(Keys.F2)
		EditBox(grid).Text = "5"
		grid.Press(Keys.Escape)
		Assert.False(qty.IsInEditMode)
		Assert.Equal(8, table.Rows(0)("Qty"))
	End Sub

	<Fact>
	Public Sub TypingOrADoubleClickPutsTheCellIntoEditMode()
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(400, 200)
		Dim name As UltraGridCell = grid.Rows(1).Cells("Name")

		grid.DoubleClickCell(name)
		Assert.True(name.IsInEditMode)
		Assert.Equal("Apple", EditBox(grid).Text)
		grid.Press(Keys.Escape)

		grid.Type("Q"c)
		Assert.True(name.IsInEditMode)
		Assert.Equal("Q", EditBox(grid).Text)
		grid.Press(Keys.Escape)

		' A band that does not allow updates keeps its cells out of edit mode.
		grid.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
		grid.DoubleClickCell(name)
		Assert.False(name.IsInEditMode)
	End Sub

	<Fact>
	Public Sub AValueOfTheWrongTypeGoesToTheErrorEventAndTheCellKeepsItsValue()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UserGrid = GridFixture.BindGrid(table)
		grid.Size = New Size(400, 200)
		Dim qty As UltraGridCell = grid.Rows(0).Cells("Qty")
		Dim errors As New List(Of DataErrorInfo)
		AddHandler grid.Error, Sub(sender As Object, e As ErrorEventArgs) errors.Add(e.DataErrorInfo)

		grid.DoubleClickCell(qty)
		EditBox(grid).Text = "many"
		grid.Press(Keys.Enter)

		Assert.Equal(1, errors.Count)
		Assert.Same(qty, errors(0).Cell)
		Assert.Equal("many", errors(0).InvalidValue)
		Assert.Equal(3, table.Rows(0)("Qty"))
		Assert.Equal(3, qty.Value)
	End Sub

	<Fact>
	Public Sub ArrowsTabHomeAndEndMoveTheActiveCell()
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(400, 200)
		Dim row0 As UltraGridRow = grid.Rows(0)
		Dim row1 As UltraGridRow = grid.Rows(1)

		grid.ClickAt(Point.Add(grid.GetCellRectangle(row0, row0.Band.Columns("Name")).Location, New Size(3, 3)))
		Assert.Same(row0.Cells("Name"), grid.ActiveCell)
		grid.Press(Keys.Right)
		Assert.Same(row0.Cells("Qty"), grid.ActiveCell)
		grid.Press(Keys.Down)
		Assert.Same(row1.Cells("Qty"), grid.ActiveCell)
		Assert.Same(row1, grid.ActiveRow)
		grid.Press(Keys.End)
		Assert.Same(row1.Cells("Price"), grid.ActiveCell)
		grid.Press(Keys.Home)
		Assert.Same(row1.Cells("Name"), grid.ActiveCell)
		grid.Press(Keys.Tab)
		Assert.Same(row1.Cells("Qty"), grid.ActiveCell)
		grid.Press(Keys.Shift Or Keys.Tab)
		grid.Press(Keys.Up)
		Assert.Same(row0.Cells("Name"), grid.ActiveCell)
		grid.Press(Keys.Left)
		Assert.Same(row0.Cells("Name"), grid.ActiveCell)
	End Sub

	<Fact>
	Public Sub TabOrRightAtARowsLastCellGoesToTheNextRowsFirstCell()
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(400, 200)
		Dim row0 As UltraGridRow = grid.Rows(0)

		grid.ClickAt(Point.Add(grid.GetCellRectangle(row0, row0.Band.Columns("Price")).Location, New Size(3, 3)))
		grid.Press(Keys.Tab)
		Assert.Same(grid.Rows(1).Cells("Name"), grid.ActiveCell)
		grid.Press(Keys.End)
		grid.Press(Keys.Right)
		Assert.Same(grid.Rows(2).Cells("Name"), grid.ActiveCell)
	End Sub

	''' <summary>
	''' After the Delete question (a message box, answered Yes) a click on the grid gives it the
	''' focus, so its keys reach it again.
	''' </summary>
	<Fact>
	Public Sub AfterTheDeleteQuestionAClickGivesTheGridTheFocus()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UserGrid = GridFixture.BindGrid(table)
		grid.Dock = DockStyle.Fill
		Dim focused As Boolean = False
		Using form As New Form(), answer As New Timer()
			form.Controls.Add(grid)
			answer.Interval = 50
			AddHandler answer.Tick, Sub(sender As Object, e As EventArgs)
										For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
											If Not box Is form Then
												box.DialogResult = DialogResult.Yes
											End If
										Next
									End Sub
			AddHandler form.Shown, Sub(sender As Object, e As EventArgs)
									   answer.Start()
									   grid.ClickRowSelector(grid.Rows(0))
									   grid.Press(Keys.Delete)
									   grid.ClickRowSelector(grid.Rows(0))
									   focused = grid.Focused
									   form.Close()
								   End Sub
			form.ShowDialog()
		End Using

		Assert.Equal(3, table.Rows.Count)
		Assert.True(focused)
	End Sub

End Class
