''' <summary>
''' What can be selected and navigated to in the grid: rows, cells and headers.
''' </summary>
Public MustInherit Class GridItemBase
	Inherits SubObjectBase

	Friend ReadOnly Property SelectChangeType() As Object

End Class
