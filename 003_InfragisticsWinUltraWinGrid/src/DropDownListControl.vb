''' <summary>
''' What a drop-down (an UltraDropDown or an UltraCombo) shows while it is dropped down: its rows,
''' each with the texts of its band's shown columns, the selected row highlighted. A click on a
''' row chooses it through the drop-down's selection manager and closes the list up.
''' </summary>
Friend Class DropDownListControl
	Inherits Control

	Private ReadOnly dropDownValue As UltraDropDownBase

	Friend Sub New(ByVal dropDown As UltraDropDownBase)
		Me.dropDownValue = dropDown
		Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
		Me.SetStyle(ControlStyles.Selectable, False)
	End Sub

	Private ReadOnly Property LineHeight() As Integer
		Get
			Return Me.Font.Height + 4
		End Get
	End Property

	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		MyBase.OnPaint(e)
		Dim g As Graphics = e.Graphics
		g.FillRectangle(SystemBrushes.Window, Me.ClientRectangle)
		g.DrawRectangle(SystemPens.ControlDark, 0, 0, Me.Width - 1, Me.Height - 1)
		If Me.dropDownValue.DisplayLayout.Bands.Count = 0 Then
			Return
		End If
		Dim columns As List(Of UltraGridColumn) = Me.dropDownValue.DisplayLayout.Bands(0).GetOrderedVisibleColumns()
		Dim rows As RowsCollection = Me.dropDownValue.Rows
		For i As Integer = 0 To rows.Count - 1
			Dim lineRect As New Rectangle(1, i * Me.LineHeight + 1, Me.Width - 2, Me.LineHeight)
			Dim selected As Boolean = rows(i) Is Me.dropDownValue.SelectedRow
			If selected Then
				g.FillRectangle(SystemBrushes.Highlight, lineRect)
			End If
			Dim x As Integer = lineRect.X
			For Each column As UltraGridColumn In columns
				TextRenderer.DrawText(g, rows(i).GetCellText(column), Me.Font, New Rectangle(x + 2, lineRect.Y, column.Width - 4, lineRect.Height), If(selected, SystemColors.HighlightText, SystemColors.WindowText), TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
				x += column.Width
			Next
		Next
	End Sub

	''' <summary>
	''' The row under the pointer becomes the drop-down's chosen row and the list closes up.
	''' </summary>
	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		MyBase.OnMouseDown(e)
		Dim index As Integer = (e.Y - 1) \ Me.LineHeight
		If e.Button <> MouseButtons.Left OrElse index < 0 OrElse index >= Me.dropDownValue.Rows.Count Then
			Return
		End If
		Dim row As UltraGridRow = Me.dropDownValue.Rows(index)
		Dim manager As ISelectionManager = Me.dropDownValue
		manager.ActivateItem(row)
		manager.SelectItem(row, True)
		manager.OnMouseUp(New MouseMessageInfo(e, e.Clicks))
	End Sub

End Class
