Imports System.Drawing.Printing

Public Class PrintTests

	''' <summary>
	''' Runs the document's printing steps page by page onto bitmaps, as a print controller
	''' would (Mono's PrintDocument.Print needs an installed printer, this does not).
	''' </summary>
	Private Class PagePrintingDocument
		Inherits UltraGridPrintDocument

		Public Function PrintPages() As Integer
			Dim pages As Integer = 0
			Dim startArgs As New PrintEventArgs()
			Me.OnBeginPrint(startArgs)
			If Not startArgs.Cancel Then
				Dim more As Boolean = True
				Do While more
					Using page As New Bitmap(850, 1100), g As Graphics = Graphics.FromImage(page)
						Dim e As New PrintPageEventArgs(g, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), New PageSettings())
						Me.OnPrintPage(e)
						more = e.HasMorePages
					End Using
					pages += 1
				Loop
			End If
			Me.OnEndPrint(New PrintEventArgs())
			Return pages
		End Function
	End Class

	Private Shared Function PrintedPages(ByVal rowCount As Integer) As Integer
		Dim table As New DataTable("Numbers")
		table.Columns.Add("N", GetType(Integer))
		For i As Integer = 1 To rowCount
			table.Rows.Add(i)
		Next
		Dim grid As UltraGrid = GridFixture.BindGrid(table)
		Dim document As New PagePrintingDocument()
		Try
			grid.Print(document)
		Catch ex As InvalidPrinterException
			' No printer here: the pages are printed below instead.
		End Try
		Return document.PrintPages()
	End Function

	<Fact>
	Public Sub TheRowsArePrintedPageByPage()
		Dim rowHeight As Integer = Control.DefaultFont.Height + 4
		Dim rowsPerPage As Integer = 900 \ rowHeight - 1

		Assert.Equal(1, PrintedPages(3))
		Assert.Equal(3, PrintedPages(2 * rowsPerPage + 1))
	End Sub

End Class
