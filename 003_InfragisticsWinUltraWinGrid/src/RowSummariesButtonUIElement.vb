''' <summary>
''' The button on a header that opens the summary dialog.
''' </summary>
Public Class RowSummariesButtonUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Friend Const ROW_SUMMARIES_BUTTON_WIDTH As Integer = 14

End Class
