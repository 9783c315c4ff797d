''' <summary>
''' The bar between two row scroll regions.
''' </summary>
Public Class RowSplitterBarUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
