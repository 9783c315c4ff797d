''' <summary>
''' The bar between two column scroll regions.
''' </summary>
Public Class ColSplitterBarUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
