''' <summary>
''' Lays the summary values of a fixed summary line out where the layout manager puts them.
''' </summary>
Friend Class LayoutContainerSummaryArea
	Implements ILayoutContainer

	Private ReadOnly line As FixedSummaryLineUIElement
	Private ReadOnly oldElements As UIElementsCollection
	Private ReadOnly clipRight As Integer

	Friend Sub New(ByVal line As FixedSummaryLineUIElement, ByVal oldElements As UIElementsCollection, ByVal clipRight As Integer)
		Me.line = line
		Me.oldElements = oldElements
		Me.clipRight = clipRight
	End Sub

	Public Function GetBounds(ByVal containerContext As Object) As Rectangle Implements ILayoutContainer.GetBounds
		Dim rect As Rectangle = Me.line.Rect
		rect.Width = Math.Max(0, Math.Min(rect.Right, Me.clipRight) - rect.Left)
		Return rect
	End Function

	Public Sub PositionItem(ByVal item As ILayoutItem, ByVal itemBounds As Rectangle, ByVal containerContext As Object) Implements ILayoutContainer.PositionItem
	End Sub

End Class
