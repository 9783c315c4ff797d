Public Class SortedColumnsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend ReadOnly Property SortVersion() As Integer

End Class
