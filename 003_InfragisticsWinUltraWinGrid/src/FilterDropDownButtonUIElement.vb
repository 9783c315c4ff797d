''' <summary>
''' The button on a header that drops down the column's filter values.
''' </summary>
Public Class FilterDropDownButtonUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Friend Const FILTER_DROPDOWN_BUTTON_WIDTH As Integer = 13

End Class
