''' <summary>
''' The sort arrow on a sorted column's header.
''' </summary>
Public Class SortIndicatorUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Friend Const SORTIND_WIDTH As Integer = 12

End Class
