Public Class UltraGrid
	Inherits UltraGridBase

	Friend Property ActiveCell() As UltraGridCell

	Friend ReadOnly Property ActiveCellInternal() As Object

	Friend ReadOnly Property AfterRowInsert() As Object

	Friend ReadOnly Property AfterRowsDeleted() As Object

	Friend ReadOnly Property AfterRowUpdate() As Object

	Friend ReadOnly Property AfterSelectChange() As Object

	Friend ReadOnly Property BeforeCellListDropDown() As Object

	Friend ReadOnly Property BeforeRowsDeleted() As Object

	Friend ReadOnly Property BeforeSelectChange() As Object

	Friend Sub BeginUpdate(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Capture() As Boolean

	Friend ReadOnly Property CellChange() As Object

	Friend ReadOnly Property CellListSelect() As Object

	Friend Function ClearAllSelected() As Object
		Return Nothing
	End Function

	Friend Sub ClearSelectedCells(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ClearSelectedRows(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub DeleteSelectedRows(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub DisposePrintHelper(ByVal ParamArray args() As Object)
	End Sub

	Friend Property Dock() As Object

	Friend Sub DragSpanEnd(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub DragSpanMove(ByVal ParamArray args() As Object)
	End Sub

	Friend Property editorWantedLastKeyDown() As Boolean

	Friend Sub EnsureTempActiveRowAssigned(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property EventManager() As Object

	Friend Function FindForm() As Object
		Return Nothing
	End Function

	Friend Sub FireEvent(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Focused() As Boolean

	Friend ReadOnly Property gridBagLayoutDragStrategy() As Object

	Friend ReadOnly Property HasSelectedBeenAllocated() As Boolean

	Friend ReadOnly Property HasSwapDropDown() As Boolean

	Friend Sub InternalHandleDataError(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property InvalidateCellOnMouseEnterLeave() As Boolean

	Friend Function IsActiveCellFirstVisibleCell() As Boolean
		Return Nothing
	End Function

	Friend Function IsActiveCellLastVisibleCell() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property IsHandleCreated() As Boolean

	Friend ReadOnly Property IsUpdating() As Boolean

	Friend ReadOnly Property KeyActionMappings() As KeyActionMappings

	Friend Sub PerformAction(ByVal ParamArray args() As Object)
	End Sub

	Friend Function PointToClient(ByVal ParamArray args() As Object) As Point
		Return Nothing
	End Function

	Friend Function PointToScreen(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function PrintDocumentHelper(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property Printing_DontInitializeRows() As RowsCollection

	Friend ReadOnly Property PrintManager() As PrintManager

	Friend Function RectangleToScreen(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Sub ResetGridBagLayoutDragStrategy(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Selected() As Selected

	Friend ReadOnly Property SpanResizeCursorHoriz() As Object

	Friend ReadOnly Property SpanResizeCursorVert() As Object

	Friend Function StartRowLayoutSpanResizeDrag(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property SwapDropDown() As Object

	Friend Property TabIndex() As Integer

	Friend Property Text() As String

	Friend Sub Update(ByVal ParamArray args() As Object)
	End Sub

	Friend Property UpdateMode() As Object

	Friend Property Visible() As Boolean

End Class
