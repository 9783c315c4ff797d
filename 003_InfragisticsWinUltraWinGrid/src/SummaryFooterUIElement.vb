''' <summary>
''' The footer of a rows collection that shows its summaries.
''' </summary>
Public Class SummaryFooterUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' True when the footer is laid out under fixed headers.
	Friend usingFixedHeaders As Boolean = False

End Class
