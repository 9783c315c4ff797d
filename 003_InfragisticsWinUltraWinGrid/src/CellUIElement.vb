''' <summary>
''' The element of a data cell: the cell of its row under its column.
''' </summary>
Public Class CellUIElement
	Inherits CellUIElementBase

	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Public Sub New(ByVal parent As UIElement, ByVal column As UltraGridColumn)
		MyBase.New(parent, column)
	End Sub

	' The merged cell element drawn over this cell, when the cell is merged with others.
	Private mergedCellElementValue As MergedCellUIElement = Nothing

	Friend ReadOnly Property MergedCellElement() As MergedCellUIElement
		Get
			Return Me.mergedCellElementValue
		End Get
	End Property

	Friend Sub SetMergedCellElement(ByVal element As MergedCellUIElement)
		Me.mergedCellElementValue = element
	End Sub

	Friend Overrides Sub PositionChildElementsHelper(ByVal column As UltraGridColumn, ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
	End Sub

	' The text the cell shows: its value as its column formats it.
	Friend Function GetCellTextHelper() As String
		If Me.Row Is Nothing OrElse Me.Column Is Nothing Then
			Return String.Empty
		End If
		Return Me.Column.GetCellText(Me.Row)
	End Function

End Class
