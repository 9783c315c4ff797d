''' <summary>
''' Shows a form with a grid of fruit: the quantities are summed below the rows and a filter
''' keeps the rows with a quantity of at least the minimum chosen in the combo above (2). A
''' fruit's colour is chosen from a drop-down while its cell is edited. With --check the program
''' writes the rows it shows (and the sum) to the console and closes as soon as the form is up.
''' </summary>
Public Module Program

	Public Function MakeTable() As DataTable
		Dim table As New DataTable("Fruit")
		table.Columns.Add("Name", GetType(String))
		table.Columns.Add("Qty", GetType(Integer))
		table.Columns.Add("Colour", GetType(Integer))
		table.Rows.Add("Pear", 3, 1)
		table.Rows.Add("Apple", 1, 2)
		table.Rows.Add("Plum", 4, 3)
		table.Rows.Add("Fig", 2, 3)
		Return table
	End Function

	''' <summary>
	''' A list of codes and their texts (for a drop-down or a combo).
	''' </summary>
	Private Function MakeList(ByVal name As String, ByVal ParamArray texts() As String) As DataTable
		Dim list As New DataTable(name)
		list.Columns.Add("Id", GetType(Integer))
		list.Columns.Add("Text", GetType(String))
		For i As Integer = 0 To texts.Length - 1
			list.Rows.Add(i + 1, texts(i))
		Next
		Return list
	End Function

	<STAThread()>
	Public Sub Main(ByVal args() As String)
		Application.EnableVisualStyles()

		Dim form As New Form()
		form.Text = "Grid example"
		form.Size = New Size(400, 300)

		Dim grid As New UltraGrid()
		grid.Dock = DockStyle.Fill
		form.Controls.Add(grid)
		grid.DataSource = MakeTable()

		Dim colours As New UltraDropDown()
		form.Controls.Add(colours)
		colours.DataSource = MakeList("Colours", "Green", "Red", "Purple")
		colours.ValueMember = "Id"
		colours.DisplayMember = "Text"

		Dim minimum As New UltraCombo()
		minimum.Dock = DockStyle.Top
		minimum.Height = minimum.Font.Height + 10
		form.Controls.Add(minimum)
		minimum.DataSource = MakeList("Minimum", "at least 1", "at least 2", "at least 3", "at least 4")
		minimum.ValueMember = "Id"
		minimum.DisplayMember = "Text"

		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		band.Columns("Colour").ValueList = colours
		band.Summaries.Add("Total", SummaryType.Sum, band.Columns("Qty"))
		Dim filter As ColumnFilter = band.ColumnFilters("Qty")
		AddHandler minimum.ValueChanged, Sub(sender As Object, e As EventArgs)
											 filter.FilterConditions.Clear()
											 filter.FilterConditions.Add(FilterComparisionOperator.GreaterThanOrEqualTo, minimum.Value)
											 grid.Invalidate()
										 End Sub
		minimum.Value = 2
		' A value the grid refuses (a word for a quantity) is reported; the cell keeps its value.
		AddHandler grid.Error, Sub(sender As Object, e As ErrorEventArgs) MessageBox.Show(form, e.DataErrorInfo.ErrorText, form.Text)

		If Array.IndexOf(args, "--check") >= 0 Then
			AddHandler form.Shown, Sub(sender As Object, e As EventArgs)
									   For i As Integer = 0 To grid.Rows.Count - 1
										   If Not grid.Rows(i).IsFilteredOut Then
											   Console.WriteLine(grid.Rows(i).Cells("Name").Text & " " & grid.Rows(i).Cells("Qty").Text)
										   End If
									   Next
									   Console.WriteLine("Total " & grid.Rows.SummaryValues("Total").SummaryText)
									   form.Close()
								   End Sub
		End If

		Application.Run(form)
	End Sub

End Module
