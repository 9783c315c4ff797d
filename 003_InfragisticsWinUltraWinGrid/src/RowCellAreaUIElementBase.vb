''' <summary>
''' Base of the areas of a row that hold its cells.
''' </summary>
Public MustInherit Class RowCellAreaUIElementBase
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' Values resolved for the row while its cells are positioned; the cells read them.
	Friend cellBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
	Friend cellSpacingResolved As Integer = 0
	Friend usingFixedHeaders As Boolean = False
	Friend mergeableCellBordersBetweenRows As Boolean = False

	Protected MustOverride Function CreateCellUIElement(ByVal oldElems As UIElementsCollection) As CellUIElementBase

	' Width of the separator drawn at the right edge of the fixed columns.
	Friend Const FIXED_CELL_SEPARATOR_WIDTH As Integer = 2

	' Adds the separator drawn at the right edge of the fixed columns, reusing an old one.
	Friend Shared Sub AddFixedCellSeparatorUIElement(ByVal parent As UIElement, ByVal band As UltraGridBand, ByVal oldElements As UIElementsCollection, ByVal left As Integer)
		Dim separator As FixedCellSeparatorUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(FixedCellSeparatorUIElement), True), FixedCellSeparatorUIElement)
		If separator Is Nothing Then
			separator = New FixedCellSeparatorUIElement(parent)
		End If
		separator.Initialize(band)
		Dim parentRect As Rectangle = parent.Rect
		separator.Rect = New Rectangle(left, parentRect.Y, FIXED_CELL_SEPARATOR_WIDTH, parentRect.Height)
		parent.ChildElements.Add(separator)
	End Sub

End Class
