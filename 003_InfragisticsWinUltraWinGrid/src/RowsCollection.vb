Public Class RowsCollection
	Inherits SubObjectsCollectionBase

	Friend ReadOnly Property All() As Object

	Friend ReadOnly Property Band() As FormulaRowIndexSource

	Friend ReadOnly Property CalcReference() As Object

	Friend Function Contains(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Property Count() As Integer

	Friend Shared Function CreateEmptyRowsCollection() As Object
		Return Nothing
	End Function

	Friend Sub DirtyRows(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub EnsureSortedAndFilteredHelper(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub FireInitializeRowsCollection(ByVal ParamArray args() As Object)
	End Sub

	Friend Function GetFirstVisibleRow() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetLastVisibleRow() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetRowAtVisibleIndex(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Function GetRowAtVisibleIndexOffset(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property GroupByColumn() As UltraGridColumn

	Friend Function HasFixedRows(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend Function IndexOf(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Sub Initialize(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalClearHelper(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalTraverseRowsHelper(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property IsGroupByRows() As Boolean

	Friend ReadOnly Property IsPotentiallyVisibleOnScreen() As Boolean

	Friend ReadOnly Property IsRootRowsCollection() As Boolean

	Friend ReadOnly Property IsStillValid() As Boolean

	Friend Property IsTopLevel() As Boolean

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend Sub MoveFixedRowsToProperLocation(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub MoveRowToCorrectSortOrder(ByVal ParamArray args() As Object)
	End Sub

	Friend Shared Sub NotifyCalcManager_ValueChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ParentRow() As UltraGridRow

	Friend Sub Refresh(ByVal ParamArray args() As Object)
	End Sub

	Friend Shared ReadOnly Property RowsSortComparer() As RowsSortComparer

	Friend ReadOnly Property SummaryValues() As SummaryValuesCollection

	Friend ReadOnly Property SupportsFixedRows() As RowsCollection

	Friend ReadOnly Property TemplateAddRow() As UltraGridRow

	Friend ReadOnly Property TemplateRowLocationDefault() As Object

	Friend ReadOnly Property TopLevelRowsCollection() As Object

	Friend Sub UnBind(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property UnSortedActualRows() As RowsCollection

	Friend ReadOnly Property verifiedGroupByHierarchyBandsVersion() As Integer

	Friend ReadOnly Property verifiedSpecialRowsCacheVersion() As Integer

	Friend ReadOnly Property VerifyVersion() As Integer

	Friend ReadOnly Property VisibleRowCount() As Integer

End Class
