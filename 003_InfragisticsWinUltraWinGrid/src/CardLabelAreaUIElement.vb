''' <summary>
''' The area of a card view that holds the column labels.
''' </summary>
Public Class CardLabelAreaUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
