''' <summary>
''' The cells of a row, one for each column of the row's band, made when first asked for.
''' </summary>
Public Class CellsCollection
	Inherits SubObjectBase

	Private ReadOnly rowValue As UltraGridRow
	Private ReadOnly cells As New Hashtable()

	Friend Sub New(ByVal row As UltraGridRow)
		Me.rowValue = row
	End Sub

	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me.rowValue
		End Get
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			Return Me.rowValue.Band.Columns.Count
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As UltraGridCell
		Get
			If column Is Nothing Then
				Throw New ArgumentNullException("column")
			End If
			Dim cell As UltraGridCell = CType(Me.cells(column), UltraGridCell)
			If cell Is Nothing Then
				cell = Me.rowValue.CreateCell(column)
				Me.cells(column) = cell
			End If
			Return cell
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
		Get
			Return Me(Me.rowValue.Band.Columns(index))
		End Get
	End Property

	''' <summary>
	''' The cell of the column with the key; an unknown key throws.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
		Get
			Return Me(Me.rowValue.Band.Columns(key))
		End Get
	End Property

	Friend Function HasCell(ByVal column As UltraGridColumn) As Boolean
		Return Me.cells.ContainsKey(column)
	End Function

	Friend Sub Clear()
		Me.cells.Clear()
	End Sub

	Protected Overrides Sub OnDispose()
		For Each cell As UltraGridCell In Me.cells.Values
			cell.Dispose()
		Next
		Me.cells.Clear()
		MyBase.OnDispose()
	End Sub

End Class
