Public Class CellsCollection
	Inherits SubObjectsCollectionBase



End Class
