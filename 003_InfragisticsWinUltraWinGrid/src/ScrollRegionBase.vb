Public Class ScrollRegionBase
	Inherits KeyedSubObjectBase

	Friend ReadOnly Property HasScrollBarInfo() As Boolean

	Friend ReadOnly Property ScrollBarInfo() As Object

End Class
