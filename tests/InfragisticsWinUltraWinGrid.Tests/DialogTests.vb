Public Class DialogTests

	Private Shared Function FindControl(ByVal parent As Control, ByVal name As String) As Control
		For Each child As Control In parent.Controls
			If child.Name = name Then
				Return child
			End If
			Dim found As Control = FindControl(child, name)
			If Not found Is Nothing Then
				Return found
			End If
		Next
		Return Nothing
	End Function

	' The grid of the items, its Qty column (qty) filtered (filter) by two conditions: under 2, over 3.
	Private Shared Function NewGridWithTwoQtyConditions(ByRef qty As UltraGridColumn, ByRef filter As ColumnFilter) As UltraGrid
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		qty = grid.DisplayLayout.Bands(0).Columns("Qty")
		filter = grid.DisplayLayout.Bands(0).ColumnFilters(qty)
		filter.FilterConditions.Add(FilterComparisionOperator.LessThan, 2)
		filter.FilterConditions.Add(FilterComparisionOperator.GreaterThan, 3)
		Return grid
	End Function

	<Fact>
	Public Sub TheCustomFilterDialogAppliesWhatItShows()
		Dim qty As UltraGridColumn = Nothing
		Dim filter As ColumnFilter = Nothing
		Dim grid As UltraGrid = NewGridWithTwoQtyConditions(qty, filter)

		Using dialog As New CustomRowFiltersDialog(grid)
			Assert.True(dialog.InitializeDialog(qty, filter, grid.Rows))
			Assert.Equal(2, dialog.Grid.Rows.Count)
			' The person picks "Or" and presses OK.
			AddHandler dialog.Shown, Sub(sender As Object, e As EventArgs)
										 CType(FindControl(dialog, "orRadioButton"), RadioButton).Checked = True
										 CType(FindControl(dialog, "okButton"), Button).PerformClick()
									 End Sub

			Assert.Equal(DialogResult.OK, dialog.InternalShowDialog())
		End Using

		Assert.Equal(FilterLogicalOperator.Or, filter.LogicalOperator)
		Assert.Equal(2, filter.FilterConditions.Count)
		Assert.Equal(New Object() {"Apple", "Plum"}, GridFixture.FilteredInValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub TheColumnEditorAddsAColumn()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim columns As ColumnsCollection = grid.DisplayLayout.Bands(0).Columns

		Using dialog As New ColumnEditorDialog(columns)
			' The person presses Add, then OK.
			AddHandler dialog.Shown, Sub(sender As Object, e As EventArgs)
										 CType(FindControl(dialog, "AddButton"), Button).PerformClick()
										 CType(FindControl(dialog, "OkButton"), Button).PerformClick()
									 End Sub
			dialog.ShowDialog()
		End Using

		Assert.Equal(4, columns.Count)
		Assert.False(columns(3).IsBound)
	End Sub

	<Fact>
	Public Sub TheColumnEditorClosedWithoutOkOrCancelTurnsGridNotificationsBackOn()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim columns As ColumnsCollection = grid.DisplayLayout.Bands(0).Columns

		Using dialog As New ColumnEditorDialog(columns)
			' The person closes the dialog without OK or Cancel (as Alt+F4 does).
			AddHandler dialog.Shown, Sub(sender As Object, e As EventArgs) dialog.Close()
			dialog.ShowDialog()
		End Using

		Assert.False(grid.DesignerChangeNotificationsDisabled)
	End Sub

	<Fact>
	Public Sub TheCustomFilterDialogsDeleteButtonDeletesTheSelectedCondition()
		Dim qty As UltraGridColumn = Nothing
		Dim filter As ColumnFilter = Nothing
		Dim grid As UltraGrid = NewGridWithTwoQtyConditions(qty, filter)

		Using dialog As New CustomRowFiltersDialog(grid)
			Assert.True(dialog.InitializeDialog(qty, filter, grid.Rows))
			' The person selects the first condition, presses Delete, then OK.
			AddHandler dialog.Shown, Sub(sender As Object, e As EventArgs)
										 Dim delete As Button = CType(FindControl(dialog, "deleteButton"), Button)
										 Assert.False(delete.Enabled)
										 dialog.Grid.Rows(0).Selected = True
										 Assert.True(delete.Enabled)
										 delete.PerformClick()
										 CType(FindControl(dialog, "okButton"), Button).PerformClick()
									 End Sub
			Assert.Equal(DialogResult.OK, dialog.InternalShowDialog())
		End Using

		Assert.Equal(1, filter.FilterConditions.Count)
		Assert.Equal(New Object() {"Plum"}, GridFixture.FilteredInValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub TheCustomFilterDialogShowsTheConditionsLeftAfterADelete()
		Dim qty As UltraGridColumn = Nothing
		Dim filter As ColumnFilter = Nothing
		Dim grid As UltraGrid = NewGridWithTwoQtyConditions(qty, filter)
		Dim shownAfterDelete As Integer = -1

		Using dialog As New CustomRowFiltersDialog(grid)
			Assert.True(dialog.InitializeDialog(qty, filter, grid.Rows))
			' The person deletes the first condition, then the one left, then presses OK.
			AddHandler dialog.Shown, Sub(sender As Object, e As EventArgs)
										 Dim delete As Button = CType(FindControl(dialog, "deleteButton"), Button)
										 dialog.Grid.Rows(0).Selected = True
										 delete.PerformClick()
										 shownAfterDelete = dialog.Grid.Rows.Count
										 dialog.Grid.Rows(0).Selected = True
										 delete.PerformClick()
										 CType(FindControl(dialog, "okButton"), Button).PerformClick()
									 End Sub
			Assert.Equal(DialogResult.OK, dialog.InternalShowDialog())
		End Using

		Assert.Equal(1, shownAfterDelete)
		Assert.Equal(0, filter.FilterConditions.Count)
		Assert.Equal(New Object() {"Pear", "Apple", "Plum", "Fig"}, GridFixture.FilteredInValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub TheCustomFilterDialogOffersBlanksOnlyForEqualsAndNotEquals()
		Dim qty As UltraGridColumn = Nothing
		Dim filter As ColumnFilter = Nothing
		Dim grid As UltraGrid = NewGridWithTwoQtyConditions(qty, filter)
		Dim offered As New List(Of Object)

		Using dialog As New CustomRowFiltersDialog(grid)
			Assert.True(dialog.InitializeDialog(qty, filter, grid.Rows))
			' The person drops down the operand of the "over 3" condition, then presses Cancel.
			AddHandler dialog.Shown, Sub(sender As Object, e As EventArgs)
										 Dim operand As UltraGridCell = dialog.Grid.Rows(1).Cells("Operand")
										 operand.Activate()
										 operand.ShowDropDown()
										 Dim list As ValueList = CType(operand.Column.ValueList, ValueList)
										 For i As Integer = 0 To list.ValueListItems.Count - 1
											 offered.Add(list.ValueListItems(i).DataValue)
										 Next
										 CType(FindControl(dialog, "cancelButton"), Button).PerformClick()
									 End Sub
			dialog.InternalShowDialog()
		End Using

		Assert.Contains(offered, Function(v) TypeOf v Is DBNullClass)
		Assert.DoesNotContain(offered, Function(v) TypeOf v Is BlanksClass)
	End Sub

End Class
