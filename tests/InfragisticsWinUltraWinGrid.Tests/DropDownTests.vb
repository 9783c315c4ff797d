Public Class DropDownTests

	Private Shared Function NewCodes() As DataTable
		Dim table As New DataTable("Codes")
		table.Columns.Add("Id", GetType(Integer))
		table.Columns.Add("Text", GetType(String))
		table.Rows.Add(1, "One")
		table.Rows.Add(2, "Two")
		table.Rows.Add(3, "Three")
		Return table
	End Function

	' A drop-down (or combo) that lists the codes by their text, for their Id.
	Private Shared Function WithCodes(Of T As UltraDropDownBase)(ByVal list As T) As T
		list.BindingContext = New BindingContext()
		list.DataSource = NewCodes()
		list.ValueMember = "Id"
		list.DisplayMember = "Text"
		Return list
	End Function

	<Fact>
	Public Sub TheDropDownLooksUpTheDisplayTextOfAValue()
		Dim dropDown As UltraDropDown = WithCodes(New UltraDropDown())
		Dim list As IValueList = dropDown
		Dim index As Integer = -1

		Assert.Equal("Two", list.GetText(2, index))
		Assert.Equal(1, index)
		Assert.Null(list.GetText(9, index))
		Assert.Equal(-1, index)
	End Sub

	<Fact>
	Public Sub TheComboShowsTheTextOfItsValue()
		Dim combo As UltraCombo = WithCodes(New UltraCombo())

		combo.Value = 3

		Assert.Equal("Three", combo.Text)
		Assert.Equal(3, combo.Value)
		Assert.Equal("Three", combo.SelectedRow.Cells("Text").Value)
	End Sub

	<Fact>
	Public Sub ClearingTheMembersWithNothingLeavesThemEmpty()
		Dim combo As UltraCombo = WithCodes(New UltraCombo())

		combo.DisplayMember = Nothing
		combo.ValueMember = Nothing

		Assert.Equal(String.Empty, combo.DisplayMember)
		Assert.Equal(String.Empty, combo.ValueMember)
	End Sub

	<Fact>
	Public Sub AColumnShowsTheDropDownsTextForItsValues()
		Dim dropDown As UltraDropDown = WithCodes(New UltraDropDown())
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim qty As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Qty")

		qty.ValueList = dropDown

		Assert.Equal("Three", grid.Rows(0).Cells("Qty").Text)
		Assert.Equal(3, grid.Rows(0).Cells("Qty").Value)
		Assert.Equal("4", grid.Rows(2).Cells("Qty").Text)
	End Sub

	<Fact>
	Public Sub TheCombosButtonDropsItsRowsDownAndAChoiceSetsItsValueAndText()
		Dim combo As UserCombo = WithCodes(New UserCombo())
		combo.Size = New Size(200, 24)
		Dim changes As Integer = 0
		AddHandler combo.ValueChanged, Sub(sender As Object, e As EventArgs) changes += 1

		combo.ClickAt(New Point(195, 12))
		Assert.True(combo.IsDroppedDown)
		DropDownTests.ChooseRow(combo, 1)

		Assert.False(combo.IsDroppedDown)
		Assert.Equal(2, combo.Value)
		Assert.Equal("Two", combo.Text)
		Assert.Equal(1, changes)
	End Sub

	''' <summary>
	''' Clicks the row (by index) in the list the drop-down shows while dropped down.
	''' </summary>
	Private Shared Sub ChooseRow(ByVal dropDown As UltraDropDownBase, ByVal index As Integer)
		Dim list As Control = dropDown.ControlForGridDisplay
		Dim onMouseDown As Reflection.MethodInfo = list.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
		onMouseDown.Invoke(list, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, index * (list.Font.Height + 4) + 3, 0)})
	End Sub

	' A grid of the items whose Qty column lists the drop-down, with the second row's Qty double-clicked (edited).
	Private Shared Function EditQtyWith(ByVal table As DataTable, ByVal dropDown As UltraDropDown) As UserGrid
		Dim grid As UserGrid = GridFixture.BindGrid(table)
		grid.Size = New Size(400, 200)
		grid.DisplayLayout.Bands(0).Columns("Qty").ValueList = dropDown
		grid.DoubleClickCell(grid.Rows(1).Cells("Qty"))
		Return grid
	End Function

	<Fact>
	Public Sub AColumnsDropDownShowsWhileItsCellIsEditedAndTheChoiceIsCommitted()
		Dim dropDown As UltraDropDown = WithCodes(New UltraDropDown())
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UserGrid = EditQtyWith(table, dropDown)

		Assert.True(dropDown.IsDroppedDown)
		DropDownTests.ChooseRow(dropDown, 2)
		Assert.False(dropDown.IsDroppedDown)
		grid.Press(Keys.Enter)

		Assert.Equal(3, table.Rows(1)("Qty"))
		Assert.Equal("Three", grid.Rows(1).Cells("Qty").Text)
	End Sub

	<Fact>
	Public Sub UpAndDownInAColumnsOpenDropDownMoveItsHighlightAndEnterTakesIt()
		Dim dropDown As UltraDropDown = WithCodes(New UltraDropDown())
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UserGrid = EditQtyWith(table, dropDown)

		Assert.True(dropDown.IsDroppedDown)
		' The keys go where a person's go: to the text box the cell is edited in.
		Dim box As TextBox = grid.Controls.OfType(Of TextBox)().Single(Function(b) b.Visible)
		Dim onKeyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
		For Each key As Keys In New Keys() {Keys.Down, Keys.Down, Keys.Up}
			onKeyDown.Invoke(box, New Object() {New KeyEventArgs(key)})
		Next
		Assert.Equal("Two", dropDown.SelectedRow.Cells("Text").Value)
		onKeyDown.Invoke(box, New Object() {New KeyEventArgs(Keys.Enter)})
		Assert.False(dropDown.IsDroppedDown)
		onKeyDown.Invoke(box, New Object() {New KeyEventArgs(Keys.Enter)})

		Assert.Equal(2, table.Rows(1)("Qty"))
	End Sub

	''' <summary>
	''' After a choice in a combo on a form the combo keeps the focus, and a click on a cell of
	''' the grid beside it gives the grid the focus, so Down moves on.
	''' </summary>
	<Fact>
	Public Sub AfterAChoiceInTheComboTheFocusStaysOnTheFormsControls()
		Dim combo As New UserCombo()
		combo.Dock = DockStyle.Top
		combo.DataSource = NewCodes()
		combo.ValueMember = "Id"
		combo.DisplayMember = "Text"
		Dim grid As UserGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Dock = DockStyle.Fill
		Dim comboFocused As Boolean = False
		Dim gridFocused As Boolean = False
		Dim active As UltraGridRow = Nothing
		Using form As New Form()
			form.Controls.Add(grid)
			form.Controls.Add(combo)
			AddHandler form.Shown, Sub(sender As Object, e As EventArgs)
									   combo.ClickAt(New Point(combo.Width - 5, combo.Height \ 2))
									   DropDownTests.ChooseRow(combo, 1)
									   comboFocused = combo.Focused
									   grid.ClickAt(Point.Add(grid.GetCellRectangle(grid.Rows(0), grid.Rows(0).Band.Columns("Name")).Location, New Size(3, 3)))
									   gridFocused = grid.Focused
									   grid.Press(Keys.Down)
									   active = grid.ActiveRow
									   form.Close()
								   End Sub
			form.ShowDialog()
		End Using

		Assert.True(comboFocused)
		Assert.True(gridFocused)
		Assert.Equal("Apple", active.Cells("Name").Value)
	End Sub

End Class

''' <summary>
''' A combo that takes the clicks a person gives it, through its own handlers.
''' </summary>
Friend Class UserCombo
	Inherits UltraCombo

	Friend Sub ClickAt(ByVal point As Point)
		Me.OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0))
	End Sub

End Class
