''' <summary>
''' The area of a band shown as cards.
''' </summary>
Public Class CardAreaUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' Scrolls the cards with the mouse wheel; True when the wheel was used here.
	Friend Function OnMouseWheel(ByVal e As MouseEventArgs) As Boolean
		Return False
	End Function

End Class
