Public Class FilterTests

	Private Shared Function Filtered(ByVal op As FilterComparisionOperator, ByVal key As String, ByVal operand As Object) As Object()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.DisplayLayout.Bands(0).ColumnFilters(key).FilterConditions.Add(op, operand)
		Return GridFixture.FilteredInValues(grid, "Name")
	End Function

	<Fact>
	Public Sub EachComparisonOperatorFiltersTheRows()
		Assert.Equal(New Object() {"Pear"}, Filtered(FilterComparisionOperator.Equals, "Qty", 3))
		Assert.Equal(New Object() {"Apple", "Plum", "Fig"}, Filtered(FilterComparisionOperator.NotEquals, "Qty", 3))
		Assert.Equal(New Object() {"Pear", "Plum"}, Filtered(FilterComparisionOperator.GreaterThan, "Qty", 2))
		Assert.Equal(New Object() {"Pear", "Plum", "Fig"}, Filtered(FilterComparisionOperator.GreaterThanOrEqualTo, "Qty", 2))
		Assert.Equal(New Object() {"Apple"}, Filtered(FilterComparisionOperator.LessThan, "Qty", 2))
		Assert.Equal(New Object() {"Apple", "Fig"}, Filtered(FilterComparisionOperator.LessThanOrEqualTo, "Qty", 2))
	End Sub

	<Fact>
	Public Sub TextOperatorsMatchPatternsAndParts()
		Assert.Equal(New Object() {"Pear", "Plum"}, Filtered(FilterComparisionOperator.Like, "Name", "P*"))
		Assert.Equal(New Object() {"Apple", "Fig"}, Filtered(FilterComparisionOperator.NotLike, "Name", "P*"))
		Assert.Equal(New Object() {"Plum", "Fig"}, Filtered(FilterComparisionOperator.Match, "Name", "^(Pl|F)"))
		Assert.Equal(New Object() {"Pear", "Apple"}, Filtered(FilterComparisionOperator.DoesNotMatch, "Name", "^(Pl|F)"))
		Assert.Equal(New Object() {"Pear", "Plum"}, Filtered(FilterComparisionOperator.StartsWith, "Name", "p"))
		Assert.Equal(New Object() {"Apple", "Fig"}, Filtered(FilterComparisionOperator.DoesNotStartWith, "Name", "p"))
		Assert.Equal(New Object() {"Apple"}, Filtered(FilterComparisionOperator.EndsWith, "Name", "le"))
		Assert.Equal(New Object() {"Pear", "Plum", "Fig"}, Filtered(FilterComparisionOperator.DoesNotEndWith, "Name", "le"))
		Assert.Equal(New Object() {"Pear", "Apple"}, Filtered(FilterComparisionOperator.Contains, "Name", "e"))
		Assert.Equal(New Object() {"Plum", "Fig"}, Filtered(FilterComparisionOperator.DoesNotContain, "Name", "e"))
	End Sub

	<Fact>
	Public Sub BlanksMatchNullCells()
		Dim table As DataTable = GridFixture.NewItemsTable()
		table.Rows(1)("Price") = DBNull.Value
		Dim grid As UltraGrid = GridFixture.BindGrid(table)
		Dim filter As ColumnFilter = grid.DisplayLayout.Bands(0).ColumnFilters("Price")

		filter.FilterConditions.Add(FilterComparisionOperator.Equals, FilterCondition.BlankCellValue)
		Assert.Equal(New Object() {"Apple"}, GridFixture.FilteredInValues(grid, "Name"))

		filter.FilterConditions.Clear()
		filter.FilterConditions.Add(FilterComparisionOperator.Equals, FilterCondition.NonBlankCellValue)
		Assert.Equal(New Object() {"Pear", "Plum", "Fig"}, GridFixture.FilteredInValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub ConditionsJoinByTheLogicalOperator()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim filter As ColumnFilter = grid.DisplayLayout.Bands(0).ColumnFilters("Qty")
		filter.FilterConditions.Add(FilterComparisionOperator.LessThan, 2)
		filter.FilterConditions.Add(FilterComparisionOperator.GreaterThan, 3)

		Assert.Empty(GridFixture.FilteredInValues(grid, "Name"))

		filter.LogicalOperator = FilterLogicalOperator.Or
		Assert.Equal(New Object() {"Apple", "Plum"}, GridFixture.FilteredInValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub TheFilterRowAppliesWhatIsTypedIntoIt()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim filterRow As UltraGridFilterRow = grid.Rows.FilterRow
		Dim qty As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Qty")

		filterRow.Cells(qty).Value = 4
		filterRow.ApplyFilters()

		Assert.Equal(New Object() {"Plum"}, GridFixture.FilteredInValues(grid, "Name"))
	End Sub

	<Fact>
	Public Sub AChangeToTheFilterOperatorListIsReportedByTheLayout()
		Dim layout As UltraGridLayout = GridFixture.BindGrid(GridFixture.NewItemsTable()).DisplayLayout
		layout.Appearance.BackColor = Color.White
		Dim reported As New ArrayList()
		AddHandler layout.SubObjectPropChanged, Sub(info As Infragistics.Shared.PropChangeInfo) reported.Add(info.PropId)

		layout.FilterOperatorsValueList.DisplayStyle = ValueListDisplayStyle.DisplayText

		Assert.Contains(PropertyIds.FilterOperatorsValueList, reported.ToArray())
	End Sub

End Class
