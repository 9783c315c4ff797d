''' <summary>
''' The selected column headers.
''' </summary>
Public Class SelectedColsCollection
	Inherits SelectedItemsCollectionBase(Of ColumnHeader)

	Friend Sub New()
	End Sub

End Class
