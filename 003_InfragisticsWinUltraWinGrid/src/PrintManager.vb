''' <summary>
''' Prints a grid's rows through its print document, page by page: each page gets the column
''' headers and then as many of the rows that are shown (not hidden, not filtered out) as fit.
''' </summary>
Friend Class PrintManager

	Private ReadOnly grid As UltraGrid
	Private document As UltraGridPrintDocument = Nothing
	Private rows As List(Of UltraGridRow) = Nothing
	Private nextRow As Integer = 0
	Private hasMorePagesValue As Boolean = False
	Private printerGraphics As Graphics = Nothing

	Friend Sub New(ByVal grid As UltraGrid)
		Me.grid = grid
	End Sub

	''' <summary>
	''' Takes the rows to print and starts printing them on the document's pages.
	''' </summary>
	Friend Sub BeginPrint(ByVal document As UltraGridPrintDocument, ByVal e As System.Drawing.Printing.PrintEventArgs)
		Me.EndPrint()
		Me.document = document
		Me.rows = New List(Of UltraGridRow)
		For i As Integer = 0 To Me.grid.Rows.Count - 1
			If Not Me.grid.Rows(i).HiddenResolved Then
				Me.rows.Add(Me.grid.Rows(i))
			End If
		Next
		Me.nextRow = 0
		Me.hasMorePagesValue = Me.rows.Count > 0
		AddHandler document.PrintPage, AddressOf Me.OnPrintPage
	End Sub

	''' <summary>
	''' Stops listening to the document.
	''' </summary>
	Friend Sub EndPrint()
		If Not Me.document Is Nothing Then
			RemoveHandler Me.document.PrintPage, AddressOf Me.OnPrintPage
			Me.document = Nothing
		End If
		Me.printerGraphics = Nothing
	End Sub

	''' <summary>
	''' Whether rows are left for another page.
	''' </summary>
	Friend Property HasMorePages() As Boolean
		Get
			Return Me.hasMorePagesValue
		End Get
		Set(ByVal value As Boolean)
			Me.hasMorePagesValue = value
		End Set
	End Property

	''' <summary>
	''' The printer's graphics while a page prints (the print layout measures with it).
	''' </summary>
	Friend ReadOnly Property PrinterMetricsGraphics() As Graphics
		Get
			Return Me.printerGraphics
		End Get
	End Property

	''' <summary>
	''' How many rows have been printed so far.
	''' </summary>
	Friend ReadOnly Property PrintedRowCount() As Integer
		Get
			Return Me.nextRow
		End Get
	End Property

	Private Sub OnPrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		Me.printerGraphics = e.Graphics
		Dim bounds As Rectangle = e.MarginBounds
		Dim font As Font = Me.grid.Font
		Dim rowHeight As Integer = font.Height + 4

		Dim columns As New List(Of UltraGridColumn)
		Dim band As UltraGridBand = Me.grid.DisplayLayout.Bands(0)
		For i As Integer = 0 To band.Columns.Count - 1
			If Not band.Columns(i).Hidden AndAlso Not band.Columns(i).IsChaptered Then
				columns.Add(band.Columns(i))
			End If
		Next
		Dim columnWidth As Integer = If(columns.Count = 0, bounds.Width, bounds.Width \ columns.Count)

		Dim y As Integer = bounds.Top
		Me.DrawLine(e.Graphics, font, bounds.Left, y, columnWidth, rowHeight, columns, Nothing)
		y += rowHeight

		Do While Me.nextRow < Me.rows.Count AndAlso y + rowHeight <= bounds.Bottom
			Me.DrawLine(e.Graphics, font, bounds.Left, y, columnWidth, rowHeight, columns, Me.rows(Me.nextRow))
			Me.nextRow += 1
			y += rowHeight
		Loop

		Me.hasMorePagesValue = Me.nextRow < Me.rows.Count
		e.HasMorePages = Me.hasMorePagesValue
	End Sub

	''' <summary>
	''' Draws the header captions (row Nothing) or the row's cell texts in boxes side by side.
	''' </summary>
	Private Sub DrawLine(ByVal g As Graphics, ByVal font As Font, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal columns As List(Of UltraGridColumn), ByVal row As UltraGridRow)
		For Each column As UltraGridColumn In columns
			Dim cellRect As New Rectangle(x, y, width, height)
			Dim text As String = If(row Is Nothing, column.Header.Caption, row.GetCellText(column))
			g.DrawRectangle(Pens.Black, cellRect)
			g.DrawString(text, font, Brushes.Black, RectangleF.op_Implicit(Rectangle.Inflate(cellRect, -2, -2)))
			x += width
		Next
	End Sub

End Class
