''' <summary>
''' A list box of grid columns, used by the column editor dialog. Each column is listed by
''' its key (or "(none)" when it has no key).
''' </summary>
Friend Class UltraGridColumnListBox
	Inherits ListBox

	' Adds the column to the end of the list and returns its index.
	Friend Function Add(ByVal column As UltraGridColumn) As Integer
		Return Me.Items.Add(column)
	End Function

	Friend Sub Remove(ByVal column As UltraGridColumn)
		Me.Items.Remove(column)
	End Sub

	Private Shared Function GetColumnText(ByVal item As Object) As String
		Dim column As UltraGridColumn = TryCast(item, UltraGridColumn)
		If column Is Nothing Then
			Return If(item Is Nothing, String.Empty, item.ToString())
		End If
		If column.Key Is Nothing OrElse column.Key.Length = 0 Then
			Return SR.GetString("ColumnsUITypeEditorList_None_Entry")
		End If
		Return column.Key
	End Function

	Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
		e.DrawBackground()
		If e.Index >= 0 AndAlso e.Index < Me.Items.Count Then
			TextRenderer.DrawText(e.Graphics, GetColumnText(Me.Items(e.Index)), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
		End If
		e.DrawFocusRectangle()
		MyBase.OnDrawItem(e)
	End Sub

End Class
