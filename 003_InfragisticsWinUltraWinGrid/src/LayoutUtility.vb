''' <summary>
''' Helpers of the row layout: spans that overlap, label sizes, elements in the active scroll
''' regions.
''' </summary>
Friend NotInheritable Class LayoutUtility

	Private Sub New()
	End Sub

	''' <summary>
	''' Whether the span [origin1, origin1 + span1) overlaps [origin2, origin2 + span2).
	''' </summary>
	Friend Shared Function Intersects(ByVal origin1 As Integer, ByVal span1 As Integer, ByVal origin2 As Integer, ByVal span2 As Integer) As Boolean
		Return origin1 < origin2 + span2 AndAlso origin2 < origin1 + span1
	End Function

	''' <summary>
	''' The size a label-only column takes in the band's row layout: its label's size.
	''' </summary>
	Friend Shared Function AccountForLabelPosition(ByVal band As UltraGridBand, ByVal labelSize As Size) As Size
		Return labelSize
	End Function

	''' <summary>
	''' Whether the element lies in the grid's active row and column scroll regions.
	''' </summary>
	Friend Shared Function IsElementInActiveScrollRegion(ByVal element As UIElement) As Boolean
		If element Is Nothing Then
			Return False
		End If
		Dim grid As UltraGridBase = TryCast(element.Control, UltraGridBase)
		If grid Is Nothing Then
			Return False
		End If
		Dim rowRegion As RowScrollRegion = TryCast(element.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)
		Dim colRegion As ColScrollRegion = TryCast(element.GetContext(GetType(ColScrollRegion), True), ColScrollRegion)
		Return (rowRegion Is Nothing OrElse rowRegion Is grid.ActiveRowScrollRegion) AndAlso _
			(colRegion Is Nothing OrElse colRegion Is grid.ActiveColScrollRegion)
	End Function

End Class
