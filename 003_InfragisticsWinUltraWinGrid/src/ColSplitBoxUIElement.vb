''' <summary>
''' The box that splits a column scroll region in two.
''' </summary>
Public Class ColSplitBoxUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
