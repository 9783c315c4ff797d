Public Class UltraGridRow
	Inherits SubObjectBase

	Friend ReadOnly Property AccessibilityObject() As Object

	Friend ReadOnly Property ActivationResolved() As Activation

	Friend ReadOnly Property AllAncestorsExpanded() As Boolean

	Friend ReadOnly Property Appearance() As AppearanceBase

	Friend ReadOnly Property AutoPreviewHeight() As Integer

	Friend ReadOnly Property Band() As UltraGridBand

	Friend Sub CancelUpdate(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Cells() As UltraGridCell

	Friend Function ChildBands(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property DataChanged() As Boolean

	Friend Sub DeleteHelper(ByVal ParamArray args() As Object)
	End Sub

	Friend Property Expanded() As Boolean

	Friend ReadOnly Property Fixed() As Boolean

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend ReadOnly Property FixedResolvedLocation() As Boolean

	Friend Function GetBand_0_Row() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetCellActivationResolved(ByVal ParamArray args() As Object) As Activation
		Return Nothing
	End Function

	Friend Function GetCellIfAllocated(ByVal ParamArray args() As Object) As UltraGridCell
		Return Nothing
	End Function

	Friend Sub GetCellRect(ByVal ParamArray args() As Object)
	End Sub

	Friend Function GetCellValue(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetChild(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetCrossParentSibling(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetEditorOwnerInfo(ByVal ParamArray args() As Object) As GridEmbeddableEditorOwnerInfoBase
		Return Nothing
	End Function

	Friend Function GetEditorResolved(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetLevelHeight(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Function GetLevelOffset(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Function GetNextVisibleRelative(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetNextVisibleRow() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetPrevVisibleRelative(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetPrevVisibleRow() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetResolvedCellActivation(ByVal ParamArray args() As Object) As Activation
		Return Nothing
	End Function

	Friend Function GetSibling(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetValueListResolved(ByVal ParamArray args() As Object) As IValueList
		Return Nothing
	End Function

	Friend ReadOnly Property HasAppearance() As Boolean

	Friend Function HasCell(ByVal ParamArray args() As Object) As UltraGridCell
		Return Nothing
	End Function

	Friend Function HasNextSibling(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend Function HasPrevSibling(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property HeightInsideRowBorders() As Object

	Friend ReadOnly Property HiddenInternal() As Boolean

	Friend ReadOnly Property HiddenResolved() As Boolean

	Friend ReadOnly Property Index() As Integer

	Friend Sub InternalOnSubObjectPropChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalPositionToRow(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InvalidateItemAllRegions(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property IsActiveRow() As Boolean

	Friend ReadOnly Property IsActiveRowInternal() As Boolean

	Friend ReadOnly Property IsAddRow() As Boolean

	Friend ReadOnly Property IsAddRowFromTemplate() As Boolean

	Friend ReadOnly Property IsCard() As Boolean

	Friend ReadOnly Property IsCardCompressed() As Boolean

	Friend ReadOnly Property IsCardStyleCompressed() As Boolean

	Friend ReadOnly Property IsDataRow() As Boolean

	Friend Function IsDescendantOf(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property IsDisabled() As Boolean

	Friend ReadOnly Property IsExpanded() As Boolean

	Friend ReadOnly Property IsFilterRow() As Boolean

	Friend ReadOnly Property IsGroupByRow() As Boolean

	Friend ReadOnly Property IsStillValid() As Boolean

	Friend ReadOnly Property IsSummaryRow() As Boolean

	Friend ReadOnly Property IsTemplateAddRow() As Boolean

	Friend ReadOnly Property IsUnModifiedAddRowFromTemplate() As Boolean

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend ReadOnly Property ListIndex() As Integer

	Friend Sub OnFixedRowIndicatorClicked(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property OverallHierarchyLevel() As Integer

	Friend ReadOnly Property ParentCollection() As RowsCollection

	Friend ReadOnly Property ParentRow() As UltraGridRow

	Friend Sub ResolveCellAppearance(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ResolveCellButtonAppearance(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property RowSpacingAfterResolved() As Object

	Friend ReadOnly Property RowSpacingBeforeResolved() As Object

	Friend ReadOnly Property ScrollCountInternal() As Integer

	Friend Property Selected() As Boolean

	Friend ReadOnly Property TotalHeight() As Integer

	Friend Sub Update(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property VisibleIndex() As Integer

End Class
