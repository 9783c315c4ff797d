''' <summary>
''' Builds the small tables and bound grids the tests use.
''' </summary>
Friend Module GridFixture

	''' <summary>
	''' Items: Name, Qty, Price; four rows (Qty 3, 1, 4, 2).
	''' </summary>
	Friend Function NewItemsTable() As DataTable
		Dim table As New DataTable("Items")
		table.Columns.Add("Name", GetType(String))
		table.Columns.Add("Qty", GetType(Integer))
		table.Columns.Add("Price", GetType(Decimal))
		table.Rows.Add("Pear", 3, 1.5D)
		table.Rows.Add("Apple", 1, 0.5D)
		table.Rows.Add("Plum", 4, 2.25D)
		table.Rows.Add("Fig", 2, 3D)
		Return table
	End Function

	''' <summary>
	''' A grid bound to the data source (the grid gets a binding context of its own, as a form
	''' would give it).
	''' </summary>
	Friend Function BindGrid(ByVal dataSource As Object) As UserGrid
		Dim grid As New UserGrid()
		grid.BindingContext = New BindingContext()
		grid.DataSource = dataSource
		Return grid
	End Function

	''' <summary>
	''' The values of the column, row by row, as the grid's rows give them.
	''' </summary>
	Friend Function ColumnValues(ByVal grid As UltraGrid, ByVal key As String) As Object()
		Dim values As New List(Of Object)
		For i As Integer = 0 To grid.Rows.Count - 1
			values.Add(grid.Rows(i).Cells(key).Value)
		Next
		Return values.ToArray()
	End Function

	''' <summary>
	''' The values of the column in the rows the filters let through.
	''' </summary>
	Friend Function FilteredInValues(ByVal grid As UltraGrid, ByVal key As String) As Object()
		Dim values As New List(Of Object)
		For i As Integer = 0 To grid.Rows.Count - 1
			If Not grid.Rows(i).IsFilteredOut Then
				values.Add(grid.Rows(i).Cells(key).Value)
			End If
		Next
		Return values.ToArray()
	End Function

End Module

''' <summary>
''' A grid that takes the mouse and keys a person gives it, through its own handlers.
''' </summary>
Friend Class UserGrid
	Inherits UltraGrid

	''' <summary>
	''' Presses and releases the left button at the point.
	''' </summary>
	Friend Sub ClickAt(ByVal point As Point)
		Dim e As New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)
		Me.OnMouseDown(e)
		Me.OnMouseUp(e)
	End Sub

	''' <summary>
	''' Clicks the cell twice in a row.
	''' </summary>
	Friend Sub DoubleClickCell(ByVal cell As UltraGridCell)
		Dim point As Point = Point.Add(Me.GetCellRectangle(cell.Row, cell.Column).Location, New Size(3, 3))
		Me.ClickAt(point)
		Me.OnMouseDown(New MouseEventArgs(MouseButtons.Left, 2, point.X, point.Y, 0))
	End Sub

	''' <summary>
	''' Types the character.
	''' </summary>
	Friend Sub Type(ByVal character As Char)
		Me.OnKeyPress(New KeyPressEventArgs(character))
	End Sub

	''' <summary>
	''' Presses and releases the key (with its modifier keys).
	''' </summary>
	Friend Sub Press(ByVal keyData As Keys)
		Me.OnKeyDown(New KeyEventArgs(keyData))
	End Sub

	''' <summary>
	''' Clicks the row selector of the row.
	''' </summary>
	Friend Sub ClickRowSelector(ByVal row As UltraGridRow)
		Me.ClickAt(New Point(2, Me.GetCellRectangle(row, row.Band.Columns(0)).Y + 2))
	End Sub

	''' <summary>
	''' Clicks the header of the column.
	''' </summary>
	Friend Sub ClickHeader(ByVal column As UltraGridColumn)
		Me.ClickAt(New Point(Me.GetCellRectangle(Me.Rows(0), column).X + 2, 2))
	End Sub

End Class
