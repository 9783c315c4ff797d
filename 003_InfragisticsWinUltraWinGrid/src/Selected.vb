''' <summary>
''' What is selected in the grid: rows, cells and columns.
''' </summary>
Public Class Selected
	Inherits SubObjectBase

	Private ReadOnly rowsValue As New SelectedRowsCollection()
	Private ReadOnly cellsValue As New SelectedCellsCollection()
	Private ReadOnly columnsValue As New SelectedColsCollection()

	Friend Sub New()
	End Sub

	Public ReadOnly Property Rows() As SelectedRowsCollection
		Get
			Return Me.rowsValue
		End Get
	End Property

	Public ReadOnly Property Cells() As SelectedCellsCollection
		Get
			Return Me.cellsValue
		End Get
	End Property

	Public ReadOnly Property Columns() As SelectedColsCollection
		Get
			Return Me.columnsValue
		End Get
	End Property

	Friend Sub ClearAllSelected()
	End Sub

End Class
