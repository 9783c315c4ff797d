Public Class BindingTests

	<Fact>
	Public Sub BindingATableGivesItsColumnsAndRows()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UltraGrid = GridFixture.BindGrid(table)

		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		Assert.Equal(New String() {"Name", "Qty", "Price"}, (From c As UltraGridColumn In band.Columns Select c.Key).ToArray())
		Assert.Equal(4, grid.Rows.Count)
		Assert.Equal("Plum", grid.Rows(2).Cells("Name").Value)
		Assert.Equal("Qty", band.Columns("Qty").Header.Caption)
	End Sub

	<Fact>
	Public Sub CellValuesAreWrittenToTheListObject()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UltraGrid = GridFixture.BindGrid(table)

		grid.Rows(1).Cells("Qty").Value = 7

		Assert.Equal(7, table.Rows(1)("Qty"))
		Assert.Equal(7, grid.Rows(1).Cells("Qty").Value)
	End Sub

	<Fact>
	Public Sub ARelationBecomesAChildBand()
		Dim data As New DataSet()
		Dim orders As DataTable = data.Tables.Add("Orders")
		orders.Columns.Add("Id", GetType(Integer))
		orders.Rows.Add(1)
		orders.Rows.Add(2)
		Dim items As DataTable = GridFixture.NewItemsTable()
		items.Columns.Add("OrderId", GetType(Integer))
		For i As Integer = 0 To items.Rows.Count - 1
			items.Rows(i)("OrderId") = If(i < 3, 1, 2)
		Next
		data.Tables.Add(items)
		data.Relations.Add("OrderItems", orders.Columns("Id"), items.Columns("OrderId"))

		Dim grid As New UltraGrid()
		grid.BindingContext = New BindingContext()
		grid.SetDataBinding(data, "Orders")

		Dim bands As BandsCollection = grid.DisplayLayout.Bands
		Assert.Equal(2, bands.Count)
		Assert.Equal("OrderItems", bands(1).Key)
		Assert.Same(bands(0), bands(1).ParentBand)
		Dim childRows As RowsCollection = grid.Rows(0).ChildBands(bands(1)).Rows
		Assert.Equal(3, childRows.Count)
		Assert.Same(grid.Rows(0), childRows(0).ParentRow)
	End Sub

	Public Class Item
		Private nameValue As String
		Private sizeValue As Integer

		Public Sub New(ByVal name As String, ByVal size As Integer)
			Me.nameValue = name
			Me.sizeValue = size
		End Sub

		Public Property Name() As String
			Get
				Return Me.nameValue
			End Get
			Set(ByVal value As String)
				Me.nameValue = value
			End Set
		End Property

		Public ReadOnly Property Size() As Integer
			Get
				Return Me.sizeValue
			End Get
		End Property
	End Class

	<Fact>
	Public Sub BindingAListTakesTheItemsProperties()
		Dim list As New List(Of Item) From {New Item("a", 1), New Item("b", 2)}
		Dim grid As UltraGrid = GridFixture.BindGrid(list)

		Assert.Equal(2, grid.DisplayLayout.Bands(0).Columns.Count)
		Assert.Equal(2, grid.Rows(1).Cells("Size").Value)

		grid.Rows(0).Cells("Name").Value = "c"
		Assert.Equal("c", list(0).Name)
	End Sub

	<Fact>
	Public Sub TheRowsFollowTheList()
		Dim table As DataTable = GridFixture.NewItemsTable()
		Dim grid As UltraGrid = GridFixture.BindGrid(table)
		Dim pear As UltraGridRow = grid.Rows(0)

		table.Rows.Add("Kiwi", 5, 1D)
		table.Rows(1).Delete()

		Assert.Equal(New Object() {"Pear", "Plum", "Fig", "Kiwi"}, GridFixture.ColumnValues(grid, "Name"))
		Assert.Same(pear, grid.Rows(0))
	End Sub

	<Fact>
	Public Sub AnUnknownColumnKeyThrows()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())

		Assert.Throws(Of ArgumentException)(Function() grid.DisplayLayout.Bands(0).Columns("Weight"))
		Assert.Throws(Of ArgumentException)(Function() grid.Rows(0).Cells("Weight"))
	End Sub

	<Fact>
	Public Sub TheColumnsFormatAndNullTextMakeTheCellText()
		Dim table As DataTable = GridFixture.NewItemsTable()
		table.Rows(0)("Price") = DBNull.Value
		Dim grid As UltraGrid = GridFixture.BindGrid(table)
		Dim price As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Price")

		price.Format = "0.000"
		price.NullText = "-"

		Assert.Equal((0.5D).ToString("0.000"), grid.Rows(1).Cells("Price").Text)
		Assert.Equal("-", grid.Rows(0).Cells("Price").Text)
	End Sub

End Class
