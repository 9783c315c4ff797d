''' <summary>
''' The button on a header that drops down the columns it can be swapped with.
''' </summary>
Public Class SwapButtonUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Friend Const SWAP_DROPDOWN_BUTTON_WIDTH As Integer = 12

End Class
