Public Class SelectedRowsCollection
	Inherits SubObjectsCollectionBase

	Friend ReadOnly Property Count() As Integer

End Class
