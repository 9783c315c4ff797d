Public Class GridItemBase

	Friend ReadOnly Property SelectChangeType() As Object

End Class
