''' <summary>
''' The expansion indicator of a group-by row.
''' </summary>
Public Class GroupByRowExpansionIndicatorUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
