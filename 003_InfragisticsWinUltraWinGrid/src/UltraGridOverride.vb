''' <summary>
''' Settings of the rows, cells and headers that a band takes from its own Override, else from
''' the layout's Override, else from the grid's defaults.
''' </summary>
<Serializable()> _
Public Class UltraGridOverride
	Inherits SubObjectBase

	''' <summary>
	''' The appearances an Override holds.
	''' </summary>
	Friend Enum OverrideAppearanceIndex
		FilterOperatorAppearance
		FilterRowAppearanceActive
	End Enum

	<NonSerialized()> Private ReadOnly layoutValue As UltraGridLayout = Nothing

	Public Sub New()
	End Sub

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	Public Property AllowAddNew() As AllowAddNew

	Public Property AllowColMoving() As AllowColMoving

	Public Property AllowColSizing() As AllowColSizing

	Public Property AllowColSwapping() As AllowColSwapping

	Public Property AllowDelete() As DefaultableBoolean

	Public Property AllowGroupBy() As Object

	Public Property AllowGroupMoving() As AllowGroupMoving

	Public Property AllowGroupSwapping() As AllowGroupSwapping

	Public Property AllowRowSummaries() As AllowRowSummaries

	Public Property AllowUpdate() As DefaultableBoolean

	Public Property BorderStyleCardArea() As Object

	Public Property BorderStyleCell() As UIElementBorderStyle

	Public Property BorderStyleHeader() As UIElementBorderStyle

	Public Property BorderStyleRow() As UIElementBorderStyle

	Public Property BorderStyleSummaryFooter() As Object

	Public Property BorderStyleSummaryFooterCaption() As String

	Public Property BorderStyleSummaryValue() As Object

	Public Property CardSpacing() As Integer

	Public Property CellClickAction() As CellClickAction

	Public Property CellDisplayStyle() As CellDisplayStyle

	Public Property CellMultiLine() As Object

	Public Property CellPadding() As Integer

	Public Property CellSpacing() As Integer

	Friend Sub ClearSelectionStrategies()
	End Sub

	Public Property ColumnAutoSizeMode() As ColumnAutoSizeMode

	Public Property DefaultColWidth() As Integer

	Public Property DefaultRowHeight() As Integer

	Public Property ExpansionIndicator() As Object

	Public Property FilterEvaluationTrigger() As FilterEvaluationTrigger

	Public Property FilterOperandStyle() As FilterOperandStyle

	Public Property FilterOperatorDefaultValue() As FilterOperatorDefaultValue

	Public Property FilterOperatorDropDownItems() As FilterOperatorDropDownItems

	Public Property FilterOperatorLocation() As FilterOperatorLocation

	Public Property FixedCellSeparatorColor() As Color

	Public Property FormulaRowIndexSource() As FormulaRowIndexSource

	Friend Function GetAppearanceIfAllocated(ByVal index As Global.Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex) As AppearanceBase
		Return Nothing
	End Function

	Public Property GroupByColumnsHidden() As Boolean

	Public Property GroupByRowDescriptionMask() As String

	Public Property GroupByRowPadding() As Integer

	Public Property GroupByRowSpacingAfter() As Object

	Public Property GroupByRowSpacingBefore() As Object

	Friend Function HasAppearance(ByVal index As Global.Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex) As Boolean
		Return Nothing
	End Function

	Public Property HeaderClickAction() As HeaderClickAction

	Friend Sub InitializeFrom(ByVal overrideObj As UltraGridOverride, ByVal propertyCategories As PropertyCategories)
	End Sub

	Public Property MaxSelectedCells() As Object

	Public Property MaxSelectedRows() As RowsCollection

	Public Property MergedCellContentArea() As MergedCellContentArea

	Public Property MergedCellStyle() As MergedCellStyle

	Public Property NullText() As String


	Friend Sub Reset()
	End Sub

	Public Property RowFilterAction() As RowFilterAction

	Public Property RowFilterMode() As RowFilterMode

	Private rowSelectorAppearanceValue As AppearanceBase = Nothing

	''' <summary>
	''' Made when first asked for.
	''' </summary>
	Public Property RowSelectorAppearance() As AppearanceBase
		Get
			If Me.rowSelectorAppearanceValue Is Nothing Then
				Me.rowSelectorAppearanceValue = New Infragistics.Win.Appearance()
			End If
			Return Me.rowSelectorAppearanceValue
		End Get
		Set(ByVal value As AppearanceBase)
			Me.rowSelectorAppearanceValue = value
		End Set
	End Property

	Public Property RowSelectorHeaderStyle() As RowSelectorHeaderStyle

	Public Property RowSelectors() As Object

	Public Property RowSelectorWidth() As Integer

	Public Property RowSizing() As RowSizing

	Public Property RowSizingArea() As RowSizingArea

	Public Property RowSizingAutoMaxLines() As Object

	Public Property RowSpacingAfter() As Integer

	Public Property RowSpacingBefore() As Object

	Public Property SelectTypeCell() As UltraGridCell

	Public Property SelectTypeCol() As Object

	Public Property SelectTypeGroupByRow() As UltraGridRow

	Public Property SelectTypeRow() As UltraGridRow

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
		Return DefaultableBoolean.Default <> Me.AllowDelete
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
		Return DefaultableBoolean.Default <> Me.AllowUpdate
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

	Public Property ShouldSerializeCellDisplayStyle() As Boolean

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

	Public Property ShouldSerializeFixedCellSeparatorColor() As Boolean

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

	Public Property SummaryDisplayArea() As SummaryDisplayAreas

	Public Property SummaryFooterCaptionVisible() As Boolean

	Public Property TipStyleCell() As TipStyle

	Public Property TipStyleRowConnector() As Object

	Public Property TipStyleScroll() As TipStyle

	Public Property FilterComparisonType() As FilterComparisonType

	Public Property HasMaskLiteralsAppearance() As Boolean

	Private maskLiteralsAppearanceValue As AppearanceBase = Nothing

	''' <summary>
	''' Made when first asked for.
	''' </summary>
	Public Property MaskLiteralsAppearance() As AppearanceBase
		Get
			If Me.maskLiteralsAppearanceValue Is Nothing Then
				Me.maskLiteralsAppearanceValue = New Infragistics.Win.Appearance()
			End If
			Return Me.maskLiteralsAppearanceValue
		End Get
		Set(ByVal value As AppearanceBase)
			Me.maskLiteralsAppearanceValue = value
		End Set
	End Property

	Public Property ShowCalculatingText() As String

	Public Property ShowInkButton() As ShowInkButton

	Public Property SortComparisonType() As SortComparisonType

End Class
