Public Class SelectedRowsCollection
	Inherits SubObjectsCollectionBase

	Friend ReadOnly Property Count() As Integer

	Friend Sub Clear(ByVal ParamArray args() As Object)
	End Sub

End Class
