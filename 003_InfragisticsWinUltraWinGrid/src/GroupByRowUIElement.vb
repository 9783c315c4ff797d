''' <summary>
''' The element of a group-by row.
''' </summary>
Public Class GroupByRowUIElement
	Inherits RowUIElementBase

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' Left edge at which the summaries shown in the group-by row are clipped.
	Friend groupByRowSummaryFooter_ClipLeft As Integer = 0

End Class
