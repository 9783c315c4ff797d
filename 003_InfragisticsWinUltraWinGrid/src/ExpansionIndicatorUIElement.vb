''' <summary>
''' The expansion indicator of a row with child rows.
''' </summary>
Public Class ExpansionIndicatorUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
