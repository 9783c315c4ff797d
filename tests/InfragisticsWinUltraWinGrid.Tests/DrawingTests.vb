Public Class DrawingTests

	''' <summary>
	''' The number of dark (text) pixels in the line of the given height at y.
	''' </summary>
	Private Shared Function DarkPixels(ByVal image As Bitmap, ByVal y As Integer, ByVal height As Integer) As Integer
		Dim count As Integer = 0
		For py As Integer = y + 1 To y + height - 2
			For px As Integer = 0 To image.Width - 1
				If image.GetPixel(px, py).GetBrightness() < 0.3F Then
					count += 1
				End If
			Next
		Next
		Return count
	End Function

	<Fact>
	Public Sub TheShownRowsAreDrawnBelowTheHeaders()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.Size = New Size(300, 200)
		grid.DisplayLayout.Bands(0).ColumnFilters("Qty").FilterConditions.Add(FilterComparisionOperator.GreaterThanOrEqualTo, 2)
		Dim rowHeight As Integer = grid.Font.Height + 4

		Using image As New Bitmap(grid.Width, grid.Height)
			grid.DrawToBitmap(image, New Rectangle(Point.Empty, image.Size))

			' The header line and the three rows left by the filter have text; nothing is below them.
			For line As Integer = 0 To 3
				Assert.True(DarkPixels(image, line * rowHeight, rowHeight) > 0, "line " & line)
			Next
			Assert.Equal(0, DarkPixels(image, 4 * rowHeight, rowHeight))
		End Using
	End Sub

End Class
