Imports System.IO

Public Class LayoutTests

	Private Shared Function SaveAndLoad(ByVal xml As Boolean) As UltraGrid
		Dim source As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim band As UltraGridBand = source.DisplayLayout.Bands(0)
		band.Columns("Name").Hidden = True
		band.Columns("Price").Width = 123
		band.Columns("Price").Header.Caption = "Unit price"
		band.Summaries.Add("total", SummaryType.Sum, band.Columns("Qty"))

		Dim stream As New MemoryStream()
		If xml Then
			source.DisplayLayout.SaveAsXml(stream)
		Else
			source.DisplayLayout.Save(stream)
		End If
		' A new stream: the saving may close the one it writes to.
		stream = New MemoryStream(stream.ToArray())

		Dim target As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		If xml Then
			target.DisplayLayout.LoadFromXml(stream)
		Else
			target.DisplayLayout.Load(stream)
		End If
		Return target
	End Function

	<Theory>
	<InlineData(False)>
	<InlineData(True)>
	Public Sub SavingAndLoadingTheLayoutKeepsTheColumns(ByVal xml As Boolean)
		Dim grid As UltraGrid = SaveAndLoad(xml)
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)

		Assert.True(band.Columns("Name").Hidden)
		Assert.False(band.Columns("Qty").Hidden)
		Assert.Equal(123, band.Columns("Price").Width)
		Assert.Equal("Unit price", band.Columns("Price").Header.Caption)
		Assert.Equal(New String() {"Name", "Qty", "Price"}, (From c As UltraGridColumn In band.Columns Select c.Key).ToArray())
	End Sub

	<Theory>
	<InlineData(False)>
	<InlineData(True)>
	Public Sub SavingAndLoadingTheLayoutKeepsTheSummaries(ByVal xml As Boolean)
		Dim grid As UltraGrid = SaveAndLoad(xml)

		Assert.Equal(10D, grid.Rows.SummaryValues("total").Value)
	End Sub

	''' <summary>
	''' A column's HiddenWhenGroupBy is saved while its band is not grouped; once it is, only a
	''' value other than Default is.
	''' </summary>
	<Fact>
	Public Sub HiddenWhenGroupByIsSavedUnlessTheBandIsGroupedAndItIsDefault()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		grid.DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		Dim saved As Func(Of String) = Function()
											 Dim stream As New MemoryStream()
											 grid.DisplayLayout.SaveAsXml(stream)
											 Return Text.Encoding.UTF8.GetString(stream.ToArray())
										 End Function
		Assert.Contains("HiddenWhenGroupBy", saved())

		band.Columns("Name").InternalSetIsGroupByColumn(True)
		band.SortedColumns.Add(band.Columns("Name"), False)
		Assert.DoesNotContain("HiddenWhenGroupBy", saved())

		band.Columns("Qty").HiddenWhenGroupBy = DefaultableBoolean.True
		Assert.Contains("HiddenWhenGroupBy", saved())
	End Sub

	<Fact>
	Public Sub TheAutoResizeWidthOfSomeRowsMeasuresTheirCells()
		Dim grid As UltraGrid = GridFixture.BindGrid(GridFixture.NewItemsTable())
		Dim name As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Name")

		Assert.Equal(name.CalculateAutoResizeWidth(PerformAutoSizeType.AllRowsInBand, False), name.CalculateAutoResizeWidth(4, False))
	End Sub

End Class
