''' <summary>
''' The area that holds a band's headers.
''' </summary>
Public Class BandHeadersUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' The rectangle the row layout of the headers is laid out in.
	Friend Function GetRowLayoutAreaRect() As Rectangle
		Return Me.RectInsideBorders
	End Function

End Class
