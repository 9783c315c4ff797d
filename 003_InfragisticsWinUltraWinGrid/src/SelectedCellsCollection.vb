''' <summary>
''' The selected cells.
''' </summary>
Public Class SelectedCellsCollection
	Inherits SelectedItemsCollectionBase(Of UltraGridCell)

	Friend Sub New()
	End Sub

End Class
