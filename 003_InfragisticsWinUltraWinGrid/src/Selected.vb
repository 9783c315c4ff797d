Public Class Selected
	Inherits SubObjectBase

	Friend ReadOnly Property Rows() As SelectedRowsCollection

	Friend ReadOnly Property Cells() As CellsCollection

	Friend Sub ClearAllSelected(ByVal ParamArray args() As Object)
	End Sub

End Class
