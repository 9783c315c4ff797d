''' <summary>
''' Shows a form with a grid of fruit: the quantities are summed below the rows and a filter
''' keeps the rows with a quantity of at least 2. With --check the program writes the rows it
''' shows (and the sum) to the console and closes as soon as the form is up.
''' </summary>
Public Module Program

	Public Function MakeTable() As DataTable
		Dim table As New DataTable("Fruit")
		table.Columns.Add("Name", GetType(String))
		table.Columns.Add("Qty", GetType(Integer))
		table.Rows.Add("Pear", 3)
		table.Rows.Add("Apple", 1)
		table.Rows.Add("Plum", 4)
		table.Rows.Add("Fig", 2)
		Return table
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

		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		band.Summaries.Add("Total", SummaryType.Sum, band.Columns("Qty"))
		band.ColumnFilters("Qty").FilterConditions.Add(FilterComparisionOperator.GreaterThanOrEqualTo, 2)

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
