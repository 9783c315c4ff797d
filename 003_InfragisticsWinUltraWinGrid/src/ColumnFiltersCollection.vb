Public Class ColumnFiltersCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend ReadOnly Property Count() As Integer

	Friend Function HasColumnFilter(ByVal ParamArray args() As Object) As ColumnFilter
		Return Nothing
	End Function

End Class
