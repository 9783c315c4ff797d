Public Class UltraGridBand
	Inherits KeyedSubObjectBase

	Friend ReadOnly Property ActualColDisplayLevels() As Integer

	Friend Property addedInBandsSerializer() As Boolean

	Friend ReadOnly Property AllowColSizingResolved() As AllowColSizing

	Friend ReadOnly Property AllowRowLayoutCellSpanSizingResolved() As GridBagLayoutAllowSpanSizing

	Friend Sub AutoResizeLayoutItem(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property BorderStyleCellResolved() As Object

	Friend ReadOnly Property BorderStyleRowResolved() As Object

	Friend Sub BumpGroupByHierarchyVersion(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub BumpMergedCellVersion(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ButtonStyleResolved() As Object

	Friend ReadOnly Property CalcReference() As Object

	Friend ReadOnly Property CalcReferenceName() As String

	Friend Function CalculateRequiredCardAreaWidth(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property CardLabelHeightDefault() As Object

	Friend ReadOnly Property CardScrollbarAccessibilityObject() As Object

	Friend ReadOnly Property CardSettings() As Object

	Friend ReadOnly Property CardView() As Boolean

	Friend ReadOnly Property CellMultiLineResolved() As DefaultableBoolean

	Friend ReadOnly Property CellPaddingResolved() As Integer

	Friend ReadOnly Property CellSpacingResolved() As Integer

	Friend Sub ClearCachedHeaderFontHeights(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ClearCachedHeightValues(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ClearGroupByColumns(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ColHeadersAccessibilityObject() As Object

	Friend ReadOnly Property Columns() As ColumnsCollection

	Friend ReadOnly Property ColumnSizingAreaResolved() As Object

	Friend ReadOnly Property ColumnsVersion() As Integer

	Friend Shared ReadOnly Property FilterBlanks() As Object

	Friend ReadOnly Property FilterClearButtonLocationResolved() As FilterClearButtonLocation

	Friend Shared ReadOnly Property FilterCustomText() As String

	Friend Shared ReadOnly Property FilterNonBlanks() As Object

	Friend ReadOnly Property FixedCellSeparatorColorResolved() As Color

	Friend ReadOnly Property FixedRowIndicatorResolved() As Object

	Friend ReadOnly Property FixedRowsLimitResolved() As Integer

	Friend ReadOnly Property FixedRowSortOrderResolved() As Object

	Friend ReadOnly Property FixedRowStyleResolved() As FixedRowStyle

	Friend ReadOnly Property FormulaRowIndexSourceResolved() As FormulaRowIndexSource

	Friend Function GetBLOverrideAppearanceFontHeight(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Sub GetLayoutItemResizeRange(ByVal ParamArray args() As Object)
	End Sub

	Friend Function GetMatchingColumn(ByVal ParamArray args() As Object) As UltraGridColumn
		Return Nothing
	End Function

	Friend Function GetOrigin(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Function GetRelatedVisibleCol(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetRowSelectorNumberWidth() As Integer
		Return Nothing
	End Function

	Friend Function GetSerializedColumnId(ByVal ParamArray args() As Object) As SerializedColumnID
		Return Nothing
	End Function

	Friend Shared Function GetValueForFilterComparision(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property Groups() As GroupsCollection

	Friend ReadOnly Property GroupsDisplayed() As Boolean

	Friend ReadOnly Property HasCalcReference() As Boolean

	Friend ReadOnly Property HasColumnsBeenAllocated() As Boolean

	Friend ReadOnly Property HasGroupBySortColumns() As Boolean

	Friend ReadOnly Property HasOverride() As Boolean

	Friend ReadOnly Property HasSortedColumns() As Boolean

	Friend ReadOnly Property HasSummaries() As Boolean

	Friend ReadOnly Property Header() As HeaderBase

	Friend ReadOnly Property HeaderClickActionResolved() As HeaderClickAction

	Friend ReadOnly Property HeaderLayoutManager() As Object

	Friend Property Hidden() As Boolean

	Friend ReadOnly Property HiddenResolved() As Boolean

	Friend ReadOnly Property HierarchicalLevel() As Integer

	Friend ReadOnly Property Index() As Integer

	Friend Sub InitListManager(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property InternalSortedColumns() As SortedColumnsCollection

	Friend Function IsDescendantOfBand(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property IsStillValid() As Boolean

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend ReadOnly Property LevelCount() As Integer

	Friend Shared Function MapToNavigateType(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Const MAX_BAND_DEPTH As Integer = 0

	Friend Property NormalizedCalcReferenceName() As String

	Friend ReadOnly Property OrderedColumnHeaders() As Object

	Friend ReadOnly Property Override() As UltraGridOverride

	Friend ReadOnly Property ParentBand() As UltraGridBand

	Friend ReadOnly Property ParentColumn() As UltraGridColumn

	Friend Const PRE_ROW_SELECTOR_WIDTH As Integer = 0

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ResetAutoFit_ColumnLastAdjustmentFullyAppliedToIndex(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ResizeLayoutItem(ByVal ParamArray args() As Object)
	End Sub

	Friend Const ROW_SELECTOR_ROW_ICON_WIDTH As Integer = 0

	Friend Const ROW_SELECTOR_WIDTH As Integer = 0

	Friend Property RowFilterModeResolved() As RowFilterMode

	Friend ReadOnly Property RowHeightResolved() As Integer

	Friend ReadOnly Property RowLayoutManager() As Object

	Friend ReadOnly Property RowSelectorExtent() As Integer

	Friend Sub SetSortedColumn(ByVal ParamArray args() As Object)
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SortedColumns() As SortedColumnsCollection

	Friend ReadOnly Property Summaries() As SummarySettingsCollection

	Friend ReadOnly Property SummaryLayoutManager() As Object

	Friend ReadOnly Property SupportsDataErrorInfoOnRowsResolved() As Boolean

	Friend ReadOnly Property UseRowLayoutResolved() As Boolean

	Friend Sub ValidateColumnCardFontCache(ByVal ParamArray args() As Object)
	End Sub

End Class
