Public Class Selected
	Inherits SubObjectBase

	Friend ReadOnly Property Rows() As SelectedRowsCollection

End Class
