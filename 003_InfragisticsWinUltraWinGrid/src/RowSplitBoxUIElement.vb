''' <summary>
''' The box that splits a row scroll region in two.
''' </summary>
Public Class RowSplitBoxUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
