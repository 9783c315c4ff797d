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

	<Fact>
	Public Sub TheDropDownLooksUpTheDisplayTextOfAValue()
		Dim dropDown As New UltraDropDown()
		dropDown.BindingContext = New BindingContext()
		dropDown.DataSource = NewCodes()
		dropDown.ValueMember = "Id"
		dropDown.DisplayMember = "Text"
		Dim list As IValueList = dropDown
		Dim index As Integer = -1

		Assert.Equal("Two", list.GetText(2, index))
		Assert.Equal(1, index)
		Assert.Null(list.GetText(9, index))
		Assert.Equal(-1, index)
	End Sub

	<Fact>
	Public Sub TheComboShowsTheTextOfItsValue()
		Dim combo As New UltraCombo()
		combo.BindingContext = New BindingContext()
		combo.DataSource = NewCodes()
		combo.ValueMember = "Id"
		combo.DisplayMember = "Text"

		combo.Value = 3

		Assert.Equal("Three", combo.Text)
		Assert.Equal(3, combo.Value)
		Assert.Equal("Three", combo.SelectedRow.Cells("Text").Value)
	End Sub

	<Fact>
	Public Sub AColumnShowsTheDropDownsTextForItsValues()
		Dim dropDown As New UltraDropDown()
		dropDown.BindingContext = New BindingContext()
		dropDown.DataSource = NewCodes()
		dropDown.ValueMember = "Id"
		dropDown.DisplayMember = "Text"
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim qty As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Qty")

		qty.ValueList = dropDown

		Assert.Equal("Three", grid.Rows(0).Cells("Qty").Text)
		Assert.Equal(3, grid.Rows(0).Cells("Qty").Value)
		Assert.Equal("4", grid.Rows(2).Cells("Qty").Text)
	End Sub

End Class
