''' <summary>
''' The selected rows.
''' </summary>
Public Class SelectedRowsCollection
	Inherits SelectedItemsCollectionBase(Of UltraGridRow)

	Friend Sub New()
	End Sub

End Class
