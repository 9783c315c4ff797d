''' <summary>
''' The area of a data row that holds its cells.
''' </summary>
Public Class RowCellAreaUIElement
	Inherits RowCellAreaUIElementBase

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Protected Overrides Function CreateCellUIElement(ByVal oldElems As UIElementsCollection) As CellUIElementBase
		Dim elem As CellUIElement = CType(UIElement.ExtractExistingElement(oldElems, GetType(CellUIElement), True), CellUIElement)
		If elem Is Nothing Then
			elem = New CellUIElement(Me)
		End If
		Return elem
	End Function

	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return CType(Me.GetContext(GetType(UltraGridRow), True), UltraGridRow)
		End Get
	End Property

	' The rectangle the row layout of the cells is laid out in.
	Friend Function GetRowLayoutAreaRect() As Rectangle
		Return Me.RectInsideBorders
	End Function

	Friend Function GetLayoutContainerSize() As Size
		Return Me.GetRowLayoutAreaRect().Size
	End Function

End Class
