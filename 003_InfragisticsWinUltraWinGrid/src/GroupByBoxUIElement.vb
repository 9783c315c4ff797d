''' <summary>
''' The group-by box above the grid's rows.
''' </summary>
Public Class GroupByBoxUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
