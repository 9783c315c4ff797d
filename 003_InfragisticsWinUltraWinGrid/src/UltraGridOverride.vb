Public Class UltraGridOverride
	Inherits SubObjectBase

	Friend ReadOnly Property AllowAddNew() As AllowAddNew

	Friend ReadOnly Property AllowColMoving() As AllowColMoving

	Friend Property AllowColSizing() As AllowColSizing

	Friend ReadOnly Property AllowColSwapping() As AllowColSwapping

	Friend ReadOnly Property AllowDelete() As Object

	Friend ReadOnly Property AllowGroupBy() As Object

	Friend ReadOnly Property AllowGroupMoving() As AllowGroupMoving

	Friend ReadOnly Property AllowGroupSwapping() As AllowGroupSwapping

	Friend ReadOnly Property AllowRowSummaries() As AllowRowSummaries

	Friend ReadOnly Property AllowUpdate() As Object

	Friend ReadOnly Property BorderStyleCardArea() As Object

	Friend Property BorderStyleCell() As UIElementBorderStyle

	Friend Property BorderStyleHeader() As UIElementBorderStyle

	Friend Property BorderStyleRow() As UIElementBorderStyle

	Friend ReadOnly Property BorderStyleSummaryFooter() As Object

	Friend ReadOnly Property BorderStyleSummaryFooterCaption() As String

	Friend ReadOnly Property BorderStyleSummaryValue() As Object

	Friend ReadOnly Property CardSpacing() As Integer

	Friend ReadOnly Property CellClickAction() As CellClickAction

	Friend ReadOnly Property CellDisplayStyle() As CellDisplayStyle

	Friend ReadOnly Property CellMultiLine() As Object

	Friend ReadOnly Property CellPadding() As Integer

	Friend ReadOnly Property CellSpacing() As Integer

	Friend Sub ClearSelectionStrategies(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ColumnAutoSizeMode() As ColumnAutoSizeMode

	Friend ReadOnly Property DefaultColWidth() As Integer

	Friend ReadOnly Property DefaultRowHeight() As Integer

	Friend ReadOnly Property ExpansionIndicator() As Object

	Friend ReadOnly Property FilterEvaluationTrigger() As FilterEvaluationTrigger

	Friend ReadOnly Property FilterOperandStyle() As FilterOperandStyle

	Friend ReadOnly Property FilterOperatorDefaultValue() As FilterOperatorDefaultValue

	Friend ReadOnly Property FilterOperatorDropDownItems() As FilterOperatorDropDownItems

	Friend ReadOnly Property FilterOperatorLocation() As FilterOperatorLocation

	Friend ReadOnly Property FixedCellSeparatorColor() As Color

	Friend ReadOnly Property FormulaRowIndexSource() As FormulaRowIndexSource

	Friend Function GetAppearanceIfAllocated(ByVal ParamArray args() As Object) As AppearanceBase
		Return Nothing
	End Function

	Friend ReadOnly Property GroupByColumnsHidden() As Boolean

	Friend ReadOnly Property GroupByRowDescriptionMask() As String

	Friend ReadOnly Property GroupByRowPadding() As Integer

	Friend ReadOnly Property GroupByRowSpacingAfter() As Object

	Friend ReadOnly Property GroupByRowSpacingBefore() As Object

	Friend Function HasAppearance(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend Property HeaderClickAction() As HeaderClickAction

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property MaxSelectedCells() As Object

	Friend ReadOnly Property MaxSelectedRows() As RowsCollection

	Friend ReadOnly Property MergedCellContentArea() As MergedCellContentArea

	Friend ReadOnly Property MergedCellStyle() As MergedCellStyle

	Friend ReadOnly Property NullText() As String

	Friend Shared ReadOnly Property OverrideAppearanceIndex() As OverrideAppearanceIndex

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property RowFilterAction() As RowFilterAction

	Friend ReadOnly Property RowFilterMode() As RowFilterMode

	Friend ReadOnly Property RowSelectorAppearance() As AppearanceBase

	Friend ReadOnly Property RowSelectorHeaderStyle() As RowSelectorHeaderStyle

	Friend ReadOnly Property RowSelectors() As Object

	Friend ReadOnly Property RowSelectorWidth() As Integer

	Friend Property RowSizing() As RowSizing

	Friend ReadOnly Property RowSizingArea() As RowSizingArea

	Friend ReadOnly Property RowSizingAutoMaxLines() As Object

	Friend Property RowSpacingAfter() As Integer

	Friend ReadOnly Property RowSpacingBefore() As Object

	Friend ReadOnly Property SelectTypeCell() As UltraGridCell

	Friend ReadOnly Property SelectTypeCol() As Object

	Friend ReadOnly Property SelectTypeGroupByRow() As UltraGridRow

	Friend ReadOnly Property SelectTypeRow() As UltraGridRow

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowAddNew() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowColMoving() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowColSizing() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowColSwapping() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowDelete() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowGroupBy() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowGroupMoving() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowGroupSwapping() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowRowSummaries() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeAllowUpdate() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleCardArea() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleCell() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleHeader() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleRow() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleSummaryFooter() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleSummaryFooterCaption() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeBorderStyleSummaryValue() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeCardSpacing() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeCellClickAction() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property ShouldSerializeCellDisplayStyle() As Boolean

	Friend Function ShouldSerializeCellMultiLine() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeCellPadding() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeCellSpacing() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeColumnAutoSizeMode() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeDefaultColWidth() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeDefaultRowHeight() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeExpansionIndicator() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeFilterEvaluationTrigger() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeFilterOperandStyle() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeFilterOperatorDefaultValue() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeFilterOperatorDropDownItems() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeFilterOperatorLocation() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property ShouldSerializeFixedCellSeparatorColor() As Boolean

	Friend Function ShouldSerializeFormulaRowIndexSource() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeGroupByColumnsHidden() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeGroupByRowDescriptionMask() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeGroupByRowPadding() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeGroupByRowSpacingAfter() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeGroupByRowSpacingBefore() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeHeaderClickAction() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeMaxSelectedCells() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeMaxSelectedRows() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowFilterAction() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowFilterMode() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSelectorHeaderStyle() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSelectors() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSelectorWidth() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSizing() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSizingArea() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSizingAutoMaxLines() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSpacingAfter() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeRowSpacingBefore() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeSelectTypeCell() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeSelectTypeCol() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeSelectTypeGroupByRow() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeSelectTypeRow() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeSummaryFooterCaptionVisible() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeTipStyleCell() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeTipStyleRowConnector() As Boolean
		Return Nothing
	End Function

	Friend Function ShouldSerializeTipStyleScroll() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SubObjectPropChanged() As Object

	Friend ReadOnly Property SummaryDisplayArea() As Object

	Friend ReadOnly Property SummaryFooterCaptionVisible() As Boolean

	Friend ReadOnly Property TipStyleCell() As UltraGridCell

	Friend ReadOnly Property TipStyleRowConnector() As Object

	Friend ReadOnly Property TipStyleScroll() As Object

	Friend ReadOnly Property FilterComparisonType() As FilterComparisonType

	Friend ReadOnly Property HasMaskLiteralsAppearance() As Boolean

	Friend ReadOnly Property MaskLiteralsAppearance() As AppearanceBase

	Friend ReadOnly Property ShowCalculatingText() As String

	Friend ReadOnly Property ShowInkButton() As ShowInkButton

	Friend ReadOnly Property SortComparisonType() As SortComparisonType

End Class
