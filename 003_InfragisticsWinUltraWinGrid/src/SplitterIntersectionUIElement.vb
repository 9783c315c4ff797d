''' <summary>
''' The box where a row splitter bar crosses a column splitter bar.
''' </summary>
Public Class SplitterIntersectionUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
