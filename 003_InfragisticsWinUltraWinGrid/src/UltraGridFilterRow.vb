Imports Infragistics.Win
Imports Infragistics.Win.Layout

Public Class UltraGridFilterRow
	Inherits Infragistics.Win.UltraWinGrid.UltraGridSpecialRowBase

#Region "Private Members"

	Private filterRowLayoutManager As Infragistics.Win.Layout.LayoutManagerBase = Nothing

	' Set to -1 indicating that it has not been verified against the version
	' of the grid bag layout manager column width cache. This forces the initialization
	' of the filterRowLayoutManager in GetFilterRowLayoutManager.
	Private verifiedRowLayoutVersion As Integer = -1

	' Cache the preferred height of the FilterRowLayoutManager in the
	' version that has been verified
	Private cachedRowLayoutPreferredHeight As Integer = -1

#End Region 'Private Members

#Region "Constructor"

	Friend Sub New(ByVal parentCollection As RowsCollection)
		MyBase.New(parentCollection)
	End Sub

#End Region 'Constructor

#Region "Utility Methods"

	''' <summary>
	''' Applies the filters specified in the filter row.
	''' </summary>
	Public Sub ApplyFilters()
		ApplyFilters(True)
	End Sub

	Friend ReadOnly Property ColumnFilters() As ColumnFiltersCollection
		Get
			Return Me.ParentCollection.ActiveColumnFiltersForceAllocation
		End Get
	End Property

	''' <summary>
	''' Applies each column in turn. Columns with no filter object, or with no pending operand
	''' or operator change, are skipped.
	''' </summary>
	Friend Sub ApplyFilters(ByVal commitEditValues As Boolean)
		Dim c As UltraGridColumn

		Dim colenum As ColumnEnumerator = Me.Band.Columns.GetEnumerator()
		Do While (colenum.MoveNext())
			c = CType(colenum.Current, UltraGridColumn)

			Me.ApplyFilters(c, commitEditValues)

		Loop
	End Sub

       Friend Sub ApplyFilters(ByVal column As UltraGridColumn, ByVal commitEditValues As Boolean)
           ' Commit only the filter row's own cell for this column. This makes the typed operand
           ' reach filterRowOperandValue before GetCellValue reads it below.
           If commitEditValues Then
               Dim activeCell As UltraGridCell = column.Layout.ActiveCell
               If Not Nothing Is activeCell AndAlso activeCell.IsInEditMode _
                   AndAlso activeCell.Row Is Me AndAlso activeCell.Column Is column Then
                   Dim lt As Boolean = True
                   activeCell.CommitEditValue(lt, True)
               End If
           End If

           Dim filters As ColumnFiltersCollection = Me.ColumnFilters
           Dim filter As ColumnFilter = If(filters.HasColumnFilter(column), filters(column), Nothing)

           If Nothing Is filter Then
               Return
           End If

           ' Nothing is pending since the last apply. Going on would raise the before and after
           ' events and refilter for no change.
           If Not filter.filterOperandModifiedSinceLastApply AndAlso Not filter.filterOperatorModifiedSinceLastApply Then
               Return
           End If

           Dim operatorVal As Object = Me.GetOperatorValue(column)
           Dim operand As Object = Me.GetCellValue(column)

           Dim origColumnFilter As ColumnFilter = filter
           ' Build the proposed filter on a clone. BeforeRowFilterChanged handlers then see it,
           ' and the live filter stays as it was if they cancel.
           Dim newColumnFilter As ColumnFilter = filter.Clone()
           newColumnFilter.FilterConditions.Clear()

           ' An empty operand (Nothing or DBNull) leaves the clone with no conditions, which
           ' clears the column's filter once applied.
           If Not Nothing Is operand AndAlso DBNull.Value IsNot operand Then
               Dim comparisionOperator As FilterComparisionOperator = Me.GetComparisionOperatorFromOperatorValue(column, operatorVal)
               Dim operandStr As String = operand.ToString()

               ' The blanks and non-blanks choices become the BlankCellValue and
               ' NonBlankCellValue operands. Any operator other than NotEquals, or one whose
               ' value is 0, is forced to Equals, and the operator cell is updated to show it.
               If UltraGridBand.FilterBlanks = operandStr OrElse UltraGridBand.FilterNonBlanks = operandStr Then
                   operand = If(UltraGridBand.FilterBlanks = operandStr, FilterCondition.BlankCellValue, FilterCondition.NonBlankCellValue)

                   If 0 <> CInt(comparisionOperator) AndAlso FilterComparisionOperator.NotEquals <> comparisionOperator Then
                       comparisionOperator = FilterComparisionOperator.Equals
                       Me.SetOperatorValue(column, comparisionOperator)
                   End If
               End If

               newColumnFilter.FilterConditions.Add(comparisionOperator, operand)
           End If

           Dim isCanceled As Boolean = Not UltraGridFilterRow.ApplyNewFiltersHelper(origColumnFilter, newColumnFilter, Me)

           If Not isCanceled Then
               ' Not canceled so reset the filter operand
               filter.filterRowOperandValue = Nothing

               ' Reset the pending operand and operator change flags.
               filter.filterOperandModifiedSinceLastApply = False
               filter.filterOperatorModifiedSinceLastApply = False
               ' Runs only when the apply was not canceled. A canceled apply keeps the pending
               ' operand and flags, so the user's entry survives.
               Me.UpdateRowDataChangedHelper()
           End If
       End Sub

       ' Applies the new filters so the logic in ColumnFilter class can use it to apply the filters
       ' based on the filters dropdown.
       '
       Friend Shared Function ApplyNewFiltersHelper(ByVal origColumnFilter As ColumnFilter, ByVal newColumnFilter As ColumnFilter, ByVal filterRow As UltraGridFilterRow) As Boolean
           ' Returns False only when a BeforeRowFilterChanged handler cancels. With no grid
           ' reachable, no events fire and the new conditions are still copied in.
           Dim col As UltraGridColumn = origColumnFilter.Column
           Dim gridBand As UltraGridBand = col.Band
           Dim gridLayout As UltraGridLayout = If(Nothing IsNot gridBand, gridBand.Layout, Nothing)
           Dim grid As UltraGridBase = If(Nothing IsNot gridLayout, gridLayout.Grid, Nothing)

           Dim evArgs As New BeforeRowFilterChangedEventArgs(newColumnFilter)

           If Not Nothing Is grid Then
               grid.FireCommonEvent(CommonEventIds.BeforeRowFilterChanged, evArgs)
           End If

           If evArgs.Cancel Then
               Return False
           End If

           ' Copy into the original only after the cancel check, so a canceled change never
           ' touches the live filter.
           origColumnFilter.InitializeFrom(newColumnFilter)

           ' New column filter was applied, so refresh the rows. Right now we don't have the capability to
           ' only invalidate UIElements and/or reapply filters so it's reapplying and reevaluating
           ' filters and then recreating UIElements for visible rows.
           If Not Nothing Is grid Then
               ' We also need to regenerate scroll related bounds and stuff in addition to
               ' reevaluating and reapplying filters.
               '
               grid.Rows.EnsureSortedAndFilteredHelper(evArgs.ProcessMode, col.Band)

               ' Fire AfterRowFilterChanged event.
               ' 
               grid.FireCommonEvent(CommonEventIds.AfterRowFilterChanged, New AfterRowFilterChangedEventArgs(col, origColumnFilter))

               ' If after the filter is applied the first row gets scrolled past all
               ' the visible rows then make the first row the very first visible row.
               '
               Dim scrollreg As RowScrollRegion = gridLayout.ActiveRowScrollRegion
               ' Skipped when there is no active scroll region, no visible rows, or ScrollBounds
               ' converts to 0.
               If Not Nothing Is scrollreg AndAlso gridLayout.Rows.VisibleRowCount > 0 AndAlso CInt(gridLayout.ScrollBounds) <> 0 Then
                   ' Keep the first row from before regeneration so it can be restored if
                   ' starting at the top still leaves the last row out of view.
                   Dim firstEnabledRow As UltraGridRow = scrollreg.FirstRow
                   scrollreg.SetDestroyVisibleRows()
                   scrollreg.RegenerateVisibleRows()
                   ' When the last scrollable row is in view but the first is not, try starting
                   ' the region at the first visible row.
                   If scrollreg.IsLastScrollableRowVisible() AndAlso Not scrollreg.IsFirstScrollableRowVisible() Then
                       scrollreg.FirstRow = gridLayout.Rows.GetFirstVisibleRow()
                       scrollreg.SetDestroyVisibleRows()
                       scrollreg.RegenerateVisibleRows(False)

                       ' If after doing so the last scrollable row is not visible, then set the first row 
                       ' for scroll region back to the first enabled row that it was before.
                       If Not scrollreg.IsLastScrollableRowVisible() Then
                           scrollreg.FirstRow = firstEnabledRow
                           scrollreg.SetDestroyVisibleRows()
                       End If
                   End If
               End If

               ' Scroll the filter row into view in case the filter condition caused the
               ' height of the filter row to increase.
               If Not Nothing Is filterRow AndAlso Not Nothing Is scrollreg Then
                   scrollreg.ScrollRowIntoView(filterRow, False, True)
               End If
           End If

           Return True
       End Function

       ''' <summary>
       ''' Clears the changed marker on cells whose filter has no pending operand or operator edit.
       ''' Cells still pending keep theirs. The row's own marker is cleared only when no column is
       ''' pending.
       ''' </summary>
       Private Sub UpdateRowDataChangedHelper()
           Dim calledSetDataChanged As Boolean = False

           Dim c As UltraGridColumn
           Dim colenum As ColumnEnumerator = Me.Band.Columns.GetEnumerator()
           Do While (colenum.MoveNext())
               c = CType(colenum.Current, UltraGridColumn)
               Dim f As ColumnFilter = Me.GetColumnFilterIfAllocated(c)
               If Not Nothing Is f AndAlso (f.filterOperandModifiedSinceLastApply OrElse f.filterOperatorModifiedSinceLastApply) Then
                   calledSetDataChanged = True
               Else
                   Dim cell As UltraGridCell = Me.GetCellIfAllocated(c)

                   If Not Nothing Is cell Then
                       cell.SetDataChanged(False)
                   End If
               End If
           Loop

           If Not calledSetDataChanged Then
               Me.SetDataChanged(False)
           End If
       End Sub

	Friend Function GetComparisionOperatorFromOperatorValue(ByVal column As UltraGridColumn, ByVal operatorValue As Object) As FilterComparisionOperator
		Dim fco As FilterComparisionOperator = FilterCondition.GetFilterComparisonOperator(operatorValue)
		' A Custom operator value resolves to the operator the layout associates with the
		' column's default filter operator.
		If FilterComparisionOperator.Custom = fco Then
			fco = column.Layout.GetAssociatedFilterComparisionOperator(column.FilterOperatorDefaultValueResolved)
		End If
		Return fco
	End Function

	Friend Function GetOperatorValueAsEnum(ByVal column As UltraGridColumn) As FilterComparisionOperator
		Return Me.GetComparisionOperatorFromOperatorValue(column, Me.GetOperatorValue(column))
	End Function

	Friend Function GetColumnFilter(ByVal column As UltraGridColumn) As ColumnFilter
		Return Me.ColumnFilters(column)
	End Function

	Friend Function GetColumnFilterIfAllocated(ByVal column As UltraGridColumn) As ColumnFilter
		Dim cf As ColumnFiltersCollection = Me.ColumnFilters
		Return If(Not cf.HasColumnFilter(column), Nothing, cf(column))
	End Function

	Friend Function IsOperandEditable(ByVal column As UltraGridColumn) As Boolean
		Dim operandStyle As FilterOperandStyle = column.FilterOperandStyleResolved
		' The operand is editable unless its resolved style is Disabled or None.
		Return FilterOperandStyle.Disabled <> operandStyle AndAlso Not FilterOperandStyle.None = operandStyle
	End Function

	''' <summary>
	''' Returns the item of the operator value list for the passed in operator
	''' </summary>
	''' <param name="filterComparisonOperator"></param>
	''' <returns>ValueListItem of the passed in operator</returns>
	Friend Function GetOperatorValueListItem(ByVal filterComparisonOperator As FilterComparisionOperator) As ValueListItem
		Dim operatorStyleIndex As Integer = -1
		Dim operatorVL As ValueList = Me.Layout.FilterOperatorValueListAll
		' The item index comes back through the second argument. An index outside the item
		' list yields Nothing.
		CType(operatorVL, IValueList).GetText(filterComparisonOperator, operatorStyleIndex)

		Dim retVal As ValueListItem = If((operatorStyleIndex >= 0) AndAlso operatorStyleIndex < operatorVL.ValueListItems.Count, operatorVL.ValueListItems(operatorStyleIndex), Nothing)
		Return retVal
	End Function

	''' <summary>
	''' return the image from the current operator value
	''' </summary>
	''' <param name="column"></param>
	''' <returns>Field used to draw the image displayed in an operator button</returns>
	Friend Function GetCurrentOperatorImage(ByVal column As UltraGridColumn) As Object
		Dim operatorValueObj As Object = Me.GetOperatorValue(column)
		Dim retVal As Object = Nothing

		' Since the Layout.FilterOperatorValueListAll value list has the images for enum values,
		' we need to find out the image for the given enum value.
		If TypeOf (operatorValueObj) Is FilterComparisionOperator Then
			Dim fco As FilterComparisionOperator = CType(operatorValueObj, FilterComparisionOperator)
			Dim filterValueListItem As ValueListItem = Me.GetOperatorValueListItem(fco)
			If Not filterValueListItem Is Nothing Then
				retVal = filterValueListItem.Appearance.Image
			End If
		End If
		Return retVal
	End Function

	''' <summary>
	''' Returns the value specified in Operator Cell
	''' </summary>
	''' <param name="column"></param>
	''' <returns>Value of Operator cell</returns>
	Friend Function GetOperatorValue(ByVal column As UltraGridColumn) As Object
		Dim retVal As Object = Nothing

		Dim filter As ColumnFilter = Me.GetColumnFilterIfAllocated(column)

		retVal = If(filter Is Nothing, Nothing, filter.filterRowOperatorValue)

		' A pending operator edit wins. Otherwise the value is derived from the applied
		' conditions. With none, a stored non-Custom operator is kept, else the column default
		' is used. With one, that condition's operator is used. With several, the value is
		' Custom.
		If Nothing Is filter OrElse Not filter.filterOperatorModifiedSinceLastApply Then
			Dim filterConditions As FilterConditionsCollection = If(filter Is Nothing, Nothing, filter.FilterConditions)
			If Nothing Is filterConditions OrElse 0 = filterConditions.Count Then
				retVal = If(TypeOf retVal Is FilterComparisionOperator AndAlso FilterComparisionOperator.Custom <> CType(retVal, FilterComparisionOperator), retVal, CObj(column.Layout.GetAssociatedFilterComparisionOperator(column.FilterOperatorDefaultValueResolved)))
			ElseIf 1 = filterConditions.Count Then
				retVal = filterConditions(0).ComparisionOperator
			Else
				retVal = FilterComparisionOperator.Custom
			End If
		End If

		Return retVal
	End Function

	''' <summary>
	''' Set the value of Operator cell
	''' </summary>
	''' <param name="column"></param>
	''' <param name="val"></param>
	Friend Sub SetOperatorValue(ByVal column As UltraGridColumn, ByVal val As Object)
		' Marks the operator as pending, so GetOperatorValue returns it until the next
		' successful apply.
		Dim filter As ColumnFilter = Me.GetColumnFilter(column)

		filter.filterRowOperatorValue = val
		filter.filterOperatorModifiedSinceLastApply = True
		Me.Cells(column).SetDataChanged(True)
		Me.InvalidateCellAllRegions(column, True, True)

		Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
		If Not Nothing Is cell AndAlso cell.IsInEditMode Then
			If column.FilterOperatorEditor.IsInEditMode Then
				column.FilterOperatorEditor.Value = val
			End If
		End If
	End Sub

	Friend Function GetIdealClearButtonSize() As Size
           ' Square, never narrower than the vertical scroll bar and at least 18 pixels. For
           ' example, a 17-pixel scroll bar gives 18x18.
           Dim height As Integer = System.Math.Max(System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 18)

		Return New Size(height, height)
	End Function

	Friend Function GetIdealOperatorButtonSize() As Size
           Dim height As Integer = System.Math.Max(System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 18)

		Return New Size(height, height)
	End Function

	Friend Function GetIdealOpearatorCellHeight(ByVal column As UltraGridColumn) As Integer
		Dim gridBand As UltraGridBand = Me.Band
		Dim fontHeight As Integer = gridBand.GetBLOverrideAppearanceFontHeight(Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex.FilterOperatorAppearance)
           ' At least 18 pixels. For example, font height 13 with padding 1 gives max(18, 15) =
           ' 18.
           Dim retVal As Integer = System.Math.Max(18, fontHeight + 2 * Me.BandInternal.CellPaddingResolved)

		Return retVal
	End Function

	Friend Function GetIdealOperandCellHeight(ByVal column As UltraGridColumn) As Integer
		' Uses the taller of the operator font and the active filter row font, plus padding
		' above and below. There is no 18-pixel minimum here. For example, fonts 13 and 15
		' with padding 2 give 19.
		Dim fontHeight As Integer = System.Math.Max(Me.Band.GetBLOverrideAppearanceFontHeight(Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex.FilterOperatorAppearance), Me.Band.GetBLOverrideAppearanceFontHeight(UltraGridOverride.OverrideAppearanceIndex.FilterRowAppearanceActive))

		Dim retVal As Integer = fontHeight + 2 * Me.BandInternal.CellPaddingResolved

		Return retVal
	End Function

	''' <summary>
	''' For example: operand 19 and clear button 18 give 19. An operator above the operand adds
	''' its 18 to make 37. Cell spacing 1 adds 2 for 39. Border thickness 1 adds 2 for 41.
	''' </summary>
	Friend Function GetIdealFilterCellHeight(ByVal column As UltraGridColumn) As Integer
		' Calculate minimum height of cell in the filter row.
		Dim gridBand As UltraGridBand = Me.BandInternal
		Dim origHeight As Integer = Me.GetIdealOperandCellHeight(column)
		If column.FilterClearButtonVisibleResolved Then
			origHeight = System.Math.Max(origHeight, Me.GetIdealClearButtonSize().Height)
		End If

		Dim operatorLocation As Infragistics.Win.UltraWinGrid.FilterOperatorLocation = column.FilterOperatorLocationResolved
		If FilterOperatorLocation.AboveOperand = operatorLocation Then
			origHeight += GetIdealOpearatorCellHeight(column)
		ElseIf FilterOperatorLocation.WithOperand = operatorLocation Then
			origHeight = System.Math.Max(origHeight, Me.GetIdealOperatorButtonSize().Height)
		End If

		Dim spacingBefore As Integer = gridBand.CellSpacingResolved
		origHeight += 2 * spacingBefore
		Dim cellBorder As UIElementBorderStyle = Me.BorderStyleCellResolved

		' Cell borders are counted when cells are spaced apart or adjacent borders cannot be
		' merged. Merged borders add nothing.
		If spacingBefore > 0 OrElse gridBand.Layout.CanMergeAdjacentBorders(cellBorder) = False Then
			Dim borderThickness As Integer = gridBand.Layout.GetBorderThickness(cellBorder)
			origHeight += 2 * borderThickness
		End If

		Return origHeight
	End Function

	''' <summary>
	''' FilterCellValueChanged handlers can change whether the filter is applied through
	''' ApplyNewFilter. Without a grid, the passed flag is returned unchanged.
	''' </summary>
	Friend Function FireFilterCellValueChangedHelper(ByVal column As UltraGridColumn, ByVal applyNewFilters As Boolean) As Boolean
		Dim g As UltraGridBase = Me.Layout.Grid

		If Not Nothing Is g Then
			Dim ea As New FilterCellValueChangedEventArgs(CType(Me.Cells(column), UltraGridFilterCell), applyNewFilters)

			g.FireCommonEvent(CommonEventIds.FilterCellValueChanged, ea, True)

			applyNewFilters = ea.ApplyNewFilter
		End If

		Return applyNewFilters
	End Function

	Friend Sub ClearFilterButtonClickedHelper(ByVal column As UltraGridColumn, ByVal applyNewFilters As Boolean)
		' Read the old operand before clearing it, because it decides whether an event and
		' apply follow.
		Dim cellValue As Object = Me.GetCellValue(column)
		Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
		Dim cellInEditMode As Boolean = Not Nothing Is cell AndAlso cell.IsInEditMode

		Me.SetCellValue(column, Nothing)

		' When the operand was already empty, or the cell is in edit mode, no event fires and
		' nothing is applied here.
		If Not cellValue Is Nothing AndAlso DBNull.Value IsNot cellValue AndAlso Not cellInEditMode Then
			applyNewFilters = Me.FireFilterCellValueChangedHelper(column, applyNewFilters)

			If applyNewFilters Then
				Me.ApplyFilters(column, False)
			End If
		End If
	End Sub

	Friend Sub OnFilterClearButtonClicked(ByVal column As UltraGridColumn)
		If Not Nothing Is column Then
			Dim cell As UltraGridCell = Me.Cells(column)
			Dim inEditMode As Boolean = Not Nothing Is cell AndAlso cell.IsInEditMode

			' When this cell is not being edited, any other edit must end first. If
			' ExitEditModeHelper returns False, the click is ignored.
			If inEditMode OrElse Me.Layout.ExitEditModeHelper() Then
				Dim trigger As FilterEvaluationTrigger = column.FilterEvaluationTriggerResolved
				' Apply at once only for the cell-value-change and Enter-or-leave-cell
				' triggers. Other triggers leave the cleared operand pending.
				Dim applyNewFilters As Boolean = FilterEvaluationTrigger.OnCellValueChange = trigger OrElse FilterEvaluationTrigger.OnEnterKeyOrLeaveCell = trigger

				Me.ClearFilterButtonClickedHelper(column, applyNewFilters)

				' Activate the cell after applying the filters since that will enter the cell
				' into edit mode.
				'
				If Not inEditMode AndAlso Not Nothing Is cell AndAlso cell.CanEnterEditMode AndAlso cell.CanBeModified Then
					cell.Activate()
					If cell.IsActiveCell Then
						cell.EnterEditMode()
					End If
				End If
			End If
		Else
			' A Nothing column clears every allocated column filter and then applies them all
			' in one pass.
			If Me.Layout.ExitEditModeHelper() Then
				Dim filters As ColumnFiltersCollection = Me.ColumnFilters

				Dim i As Integer
				For i = 0 To filters.Count - 1
					Dim filter As ColumnFilter = If(filters.HasColumnFilter(i), filters(i), Nothing)
					If Not Nothing Is filter Then
						' False keeps each column from being applied alone, unless a
						' FilterCellValueChanged handler sets ApplyNewFilter.
						Me.ClearFilterButtonClickedHelper(filter.Column, False)
					End If
				Next i
				Me.ApplyFilters()

			End If

		End If
	End Sub

	''' <summary>
	''' The custom placeholder shows the whole filter's description. An empty operand gives no
	''' tooltip.
	''' </summary>
	Friend Function GetCellTooltip(ByVal column As UltraGridColumn) As String
		Dim operand As Object = Me.GetCellValue(column)
		If Not operand Is Nothing AndAlso DBNull.Value IsNot operand Then
			If Not operand Is Nothing AndAlso operand.ToString = UltraGridBand.FilterCustomText Then
				Return Me.GetColumnFilter(column).ToString
			Else
				Dim operatorValue As FilterComparisionOperator = Me.GetComparisionOperatorFromOperatorValue(column, Me.GetOperatorValue(column))

				Dim tooltipBuilder As New System.Text.StringBuilder
				Infragistics.Win.UltraWinGrid.FilterCondition.ToString(column, tooltipBuilder, False, operatorValue, operand)
				Return tooltipBuilder.ToString
			End If
		End If
		Return Nothing
	End Function

	Friend Function HasActiveFilters(ByVal column As UltraGridColumn) As Boolean
		Dim filter As ColumnFilter = Me.GetColumnFilterIfAllocated(column)
		Return Not filter Is Nothing AndAlso filter.HasFilterConditions
	End Function

	Friend Function IsFilterCellInputValid(ByVal column As UltraGridColumn, ByVal operandVal As Object, ByRef errorMessage As String) As Boolean
		errorMessage = Nothing
		Dim operatorValue As Object = Me.GetOperatorValue(column)
		' Only the Match operator validates the operand. The validation exception's message is
		' passed back and the input is rejected. Every other operator accepts any operand.
		If TypeOf (operatorValue) Is FilterComparisionOperator Then
			Dim fco As FilterComparisionOperator = CType(operatorValue, FilterComparisionOperator)
			If FilterComparisionOperator.Match = fco Then
				Try
					Infragistics.Win.UltraWinGrid.FilterCondition.ValidateSearchPattern(fco, operandVal)
				Catch ex As System.Exception
					errorMessage = ex.Message
					Return False
				End Try
			End If
		End If
		Return True
	End Function

	Friend ReadOnly Property RowSelectorHasClearButton() As Boolean
		Get
			Dim buttonsLocation As FilterClearButtonLocation = Me.BandInternal.FilterClearButtonLocationResolved

			Return (FilterClearButtonLocation.Row = buttonsLocation OrElse FilterClearButtonLocation.RowAndCell = buttonsLocation)
		End Get
	End Property

#End Region 'Utility Methods

#Region "Base Class Overrides"

	Friend Overrides Function GetResolvedCellActivation(ByVal column As UltraGridColumn) As Activation
		If Not Me.IsOperandEditable(column) Then
			Return Infragistics.Win.UltraWinGrid.Activation.Disabled
		Else
			Return Infragistics.Win.UltraWinGrid.Activation.AllowEdit
		End If
	End Function

	''' <summary>
	''' A pending operand wins. A cleared pending operand, set to Nothing with the modified flag
	''' on, reads as Nothing and not DBNull. Otherwise the value is derived from the applied
	''' conditions. With none it is DBNull, with one it is its compare value, and with several
	''' it is the FilterCustomText placeholder.
	''' </summary>
	Public Overrides Function GetCellValue(ByVal column As UltraGridColumn) As Object
		Dim retVal As Object = Nothing
		Dim filter As ColumnFilter = Me.GetColumnFilterIfAllocated(column)

		retVal = If(filter Is Nothing, Nothing, filter.filterRowOperandValue)
		If retVal Is Nothing Then

			If Nothing Is filter OrElse Not filter.filterOperandModifiedSinceLastApply Then
				Dim filterConditions As FilterConditionsCollection = If(filter Is Nothing, Nothing, filter.FilterConditions)
				If Nothing Is filterConditions OrElse 0 = filterConditions.Count Then
					retVal = DBNull.Value
				ElseIf 1 = filterConditions.Count Then
					retVal = filterConditions(0).CompareValue
				Else
					retVal = UltraGridBand.FilterCustomText
				End If
			End If
		End If

		Return retVal
	End Function

	''' <summary>
	''' Stores the operand as pending until ApplyFilters. Nothing also counts as a change.
	''' </summary>
	Friend Overrides Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object, ByVal suppressErrorMessagePrompt As Boolean)
		Dim filter As ColumnFilter = Me.GetColumnFilter(column)
		filter.filterRowOperandValue = val
		filter.filterOperandModifiedSinceLastApply = True
		Me.Cells(column).SetDataChanged(True)
		Me.InvalidateCellAllRegions(column, True, True)

		Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)

		' When cell is in the edit mode, update the cell's editor value as well.
		'            
		If Not Nothing Is cell AndAlso Not cell.InCommitEditValue AndAlso cell.IsInEditMode Then
			If column.FilterOperandEditor.IsInEditMode Then
				column.FilterOperandEditor.Value = val
			End If
		End If
	End Sub

#End Region 'Base Class Overrides

#Region "UIElement Related Overrides"

       Friend Overrides ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
           Get
               Return Me.BandInternal.BorderStyleFilterRowResolved
           End Get
       End Property

       Friend Overrides ReadOnly Property BorderStyleCellResolved() As UIElementBorderStyle
           Get
               Return Me.BandInternal.BorderStyleFilterCellResolved
           End Get
       End Property

	Public Overrides ReadOnly Property AutoPreviewHeight() As Integer
		Get
			' Filter row cells have multiline editors so we don't
			' include them in the auto-preview layout calculations
			' when determining the row height
			'
			Return 0
		End Get
	End Property

       Public Overrides ReadOnly Property IsFilterRow() As Boolean
           Get
               Return True
           End Get
       End Property

#End Region

#Region "UIElement Overrides"

	Friend Overrides Function CreateCell(ByVal column As UltraGridColumn) As UltraGridCell
		Return New UltraGridFilterCell(Me.Cells, column)
	End Function

	Friend Overrides Function IsUIElementCompatible(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
		Return TypeOf elem Is FilterRowUIElement
	End Function

	''' <summary>
	''' Override of HasSameContext
	''' </summary>
	''' <param name="parent">Parent element</param>
	''' <param name="elem">Element to be matched as context</param>
	''' <returns>True if the UIElement context matches the passed in instance</returns>
	Friend Overrides Function HasSameContext(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
		Dim filterRowElem As FilterRowUIElement = TryCast(elem, FilterRowUIElement)
		Return Not Nothing Is filterRowElem AndAlso Me Is filterRowElem.contextRow
	End Function

       ''' <summary>
	''' Overridden. Returns the extent of the band's row selector plus the
	''' indent applied when the band is in groupbyrows mode.
	''' </summary>
       Friend Overrides ReadOnly Property RowSelectorExtentResolved() As Integer
		Get
			' AdjustUIElementRect subtracts the group-by indent from the empty rect's width,
			' so the extent shrinks by the indent. For example, extent 20 with indent 16 gives
			' 4. Outside group-by mode it is unchanged.
			Dim overallWidth As Integer = Me.BandInternal.RowSelectorExtent
			Dim bogusElemRect As Rectangle = Rectangle.Empty
			Me.AdjustUIElementRect(bogusElemRect)
			overallWidth += bogusElemRect.Width
			Return overallWidth
		End Get
       End Property

	''' <summary>
	''' Overridden. Indents the UIElement's rect if the band is in groupbyrows mode
	''' and the view style does not display multiple bands.
	''' </summary>
	''' <param name="elemRect">Element rectangle</param>
	Friend Overrides Sub AdjustUIElementRect(ByRef elemRect As Rectangle)
		' If the band is in groupbyrows mode indent the row appropriately
		'
           If Me.ParentCollection.IsGroupByRows AndAlso Not Me.Layout.ViewStyleImpl.IsMultiBandDisplay Then
			' Calculate the indent for the groupby rows
			'
			Dim indent As Integer = Me.BandInternal.CalcGroupByRowIndent(Me.ParentCollection)

			elemRect.X += indent
               elemRect.Width -= indent
		End If
	End Sub

	''' <summary>
	''' Creates the appropriate RowUIElement derived class.
	''' </summary>
	''' <param name="parent">Parent for the UIElement being created</param>
	''' <returns>Created UIElement</returns>
	Friend Overrides Function CreateRowUIElement(ByVal parent As UIElement) As UIElement
		Return New FilterRowUIElement(parent)
	End Function

	''' <summary>
	''' Initialize the UIElement.
	''' </summary>
	''' <param name="elem">Element to initialize</param>
	Friend Overrides Sub InitializeUIElement(ByVal elem As UIElement)
		Dim filterRowElem As FilterRowUIElement = CType(elem, FilterRowUIElement)
		filterRowElem.InitializeRow(Me)
	End Sub

       Friend Overrides Function GetEditorOwnerInfo(ByVal column As UltraGridColumn) As GridEmbeddableEditorOwnerInfoBase
           Return column.FilterOperandEditorOwnerInfo
       End Function

       Friend Overrides Function GetEditorResolved(ByVal column As UltraGridColumn) As EmbeddableEditorBase
           Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
           If Not cell Is Nothing Then
               Return cell.EditorResolved
           End If

           Return column.FilterOperandEditor
       End Function

	''' <summary>
	''' Lookup order: the cell's own value list, then the column's list when the operand uses
	''' the column editor, then the grid's filter drop-down. Without a grid the result is
	''' Nothing.
	''' </summary>
	Friend Overrides Function GetValueListResolved(ByVal column As UltraGridColumn) As IValueList
		' If the cell has value list then return the cell's value list.
		'
		Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
		If Not Nothing Is cell AndAlso Not Nothing Is cell.ValueList Then
			Return cell.ValueList
		End If
		If Infragistics.Win.UltraWinGrid.FilterOperandStyle.UseColumnEditor = column.FilterOperandStyleResolved Then
			Return column.ValueList
		End If

		Dim g As UltraGridBase = Me.Layout.Grid
		If Not Nothing Is g Then
			Return g.FilterDropDown
		End If
		Return Nothing
	End Function

#End Region 'UIElement Overrides

#Region "StateChanged"

	Friend Overrides Sub OnActiveStateChanged(ByVal activated As Boolean)
		MyBase.OnActiveStateChanged(activated)

		' A disposed row is not re-evaluated.
		If Not activated AndAlso Not Me.Disposed Then
			' If the filter evaluation trigger is on leaving the filter row,
			' then re-evaluate the filters.
			'
			Dim column As UltraGridColumn
			Dim filterTrigger As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger

			Dim colenum As ColumnEnumerator = Me.Band.Columns.GetEnumerator()
			Do While (colenum.MoveNext())
				column = CType(colenum.Current, UltraGridColumn)
				filterTrigger = column.FilterEvaluationTriggerResolved
				If FilterEvaluationTrigger.OnLeaveRow = filterTrigger OrElse FilterEvaluationTrigger.OnEnterKeyOrLeaveRow = filterTrigger Then
					' Apply only this column, so pending filters of columns with other
					' triggers stay pending.
					Me.ApplyFilters(column, True)
				End If

			Loop
		End If
	End Sub

#End Region 'StateChanged

#Region "FixedRows overrides"

	''' <summary>
	''' Overridden. Filter row can only resolve to top when fixedrow supported.
	''' </summary>
       Friend Overrides ReadOnly Property FixedResolvedLocation() As FixedRowStyle
		Get
			' The filter row is fixed only at the top, and only when the collection supports
			' fixed rows.
			If Not Me.ParentCollection.SupportsFixedRows Then
                   Return FixedRowStyle.Default
               End If

               Return FixedRowStyle.Top
		End Get
	End Property

	''' <summary>
	''' Overrides HasSpecialRowSeparatorBefore
	''' </summary>
       Friend Overrides ReadOnly Property HasSpecialRowSeparatorBefore() As Boolean
           Get
               Return False
           End Get
       End Property

       Friend Overrides ReadOnly Property HasSpecialRowSeparatorAfter() As Boolean
           Get
               Return 0 <> (4 And CInt(Me.BandInternal.GetSpecialRowSeparatorResolved(Me)))
           End Get
       End Property

	''' <summary>
	''' Returns filter row spacing before default.
	''' </summary>
       Friend Overrides ReadOnly Property RowSpacingBeforeResolvedBase() As Integer
		Get
			Dim spacingBefore As Integer = Me.RowSpacingBefore
			' A negative spacing means unset and falls back to the band's filter row default.
			' The same rule applies to spacing after.
			If spacingBefore < 0 Then
				spacingBefore = Me.BandInternal.FilterRowSpacingBeforeDefault
			End If
			Return spacingBefore
		End Get
	End Property

	''' <summary>
	''' Returns filter row spacing after default.
	''' </summary>
	Friend Overrides ReadOnly Property RowSpacingAfterResolvedBase() As Integer
		Get
			Dim spacingAfter As Integer = Me.RowSpacingAfter
			If spacingAfter < 0 Then
				spacingAfter = Me.BandInternal.FilterRowSpacingAfterDefault
			End If
			Return spacingAfter
		End Get
	End Property

	''' <summary>
	''' overrides Hidden
	''' </summary>
       Public Overrides ReadOnly Property Hidden() As Boolean
           Get
               If MyBase.Hidden Then
                   Return True
               End If

               Dim colColl As ColumnsCollection = Me.BandInternal.Columns
               Dim columnCount As Integer = colColl.Count
               ' The filter row is hidden only if no column can be filtered through it.
               Dim filterRowHidden As Boolean = (columnCount > 0)
               Dim i As Integer = 0
               Do While filterRowHidden AndAlso i < columnCount
                   Dim column As UltraGridColumn = colColl(i)

                   filterRowHidden = (FilterOperandStyle.None = column.FilterOperandStyleResolved) OrElse _
                       DefaultableBoolean.False = column.AllowRowFilteringResolved
                   i += 1
               Loop

               Return filterRowHidden
           End Get
       End Property

	' Provide a row prompt for the filter row.
	'
       Friend Overrides ReadOnly Property RowPromptResolved() As String
           Get
               Dim str As String = Me.BandInternal.FilterRowPromptResolved
               ' The prompt shows only while the row has no filters. An empty prompt string gives
               ' Nothing.
               If Not Nothing Is str AndAlso str.Length > 0 AndAlso Not Me.HasFilters Then
                   Return str
               End If

               Return Nothing
           End Get
       End Property

	Friend Overrides Function IsCellHidden(ByVal column As UltraGridColumn) As Boolean
		Dim c As UltraGridCell = Me.GetCellIfAllocated(column)
		' Without an allocated cell, decide from the column's operand style so no cell is
		' created just for this check.
		If Nothing Is c Then
			Return FilterOperandStyle.None = column.FilterOperandStyleResolved
		Else
			Return c.Hidden
		End If
	End Function

#End Region 'FixedRows overrides

#Region "BaseHeight"

       Friend Overrides ReadOnly Property BaseHeight() As Integer
           Get
               Dim height As Integer = 0
               If Me.BandInternal.UseRowLayoutResolved Then
                   ' Called for its side effect of refreshing cachedRowLayoutPreferredHeight when
                   ' the layout cache version has changed.
                   Me.GetFilterRowLayoutManager()
                   height = Me.cachedRowLayoutPreferredHeight
               Else
                   ' Cycle through the cells and get the maximum of the cell heights.
                   ' Compare it with RowHeight and pick the greater one.
                   '
                   Dim index As Integer
                   For index = 0 To Me.BandInternal.Columns.Count - 1
                       height = System.Math.Max(height, Me.GetIdealFilterCellHeight(Me.BandInternal.Columns(index)))
                   Next index
               End If

               ' Add the row border above and below, and never go below the base height. For
               ' example, tallest cell 41 with border 1 gives 43.
               height += 2 * Me.Layout.GetBorderThickness(Me.BorderStyleResolved)

               height = System.Math.Max(height, MyBase.BaseHeight)

               Return height
           End Get
       End Property

#End Region 'BaseHeight

#Region "LayoutManager"

	Friend Overrides ReadOnly Property LayoutManager() As LayoutManagerBase
		Get
			Return Me.GetFilterRowLayoutManager()
		End Get
	End Property

	Friend Function GetFilterRowLayoutManager() As LayoutManagerBase
		' Verify the band's cache before its version is compared. The initial -1 forces the
		' first build.
		Me.BandInternal.VerifyRowLayoutCache()

		If verifiedRowLayoutVersion <> Me.BandInternal.RowLayoutCacheVersion Then
			'Create a new filterRowLayoutManager, but use the column width information
			'of the RowLayoutManager if its a GridBagLayoutManager
			Dim manager As GridBagLayoutManager = Me.BandInternal.CreateGridBagLayoutManager()
			filterRowLayoutManager = manager

			' CType throws InvalidCastException for a manager of any other type. A Nothing
			' manager leaves the new one with no items or copied widths.
			Dim rowLayoutManager As GridBagLayoutManager = CType(Me.BandInternal.RowLayoutManager, GridBagLayoutManager)
			If Not rowLayoutManager Is Nothing Then
				For Each item As ILayoutItem In rowLayoutManager.LayoutItems
					Dim constraint As Object = rowLayoutManager.LayoutItems.GetConstraint(item)

					' Columns are wrapped so their preferred height includes the filter cell's
					' ideal height. Other items are shared as they are, with the same
					' constraints.
					If TypeOf item Is UltraGridColumn Then
						manager.LayoutItems.Add(New CellLayoutItem(Me, CType(item, UltraGridColumn)), constraint)
					Else
						manager.LayoutItems.Add(item, constraint)
					End If
				Next item

				Dim columnWidths As Integer() = rowLayoutManager.ColumnWidths
				Dim filterColumnWidths As Integer() = manager.ColumnWidths
				' Copy only the overlapping length. For example, 5 source widths into 4 slots
				' copies 4.
				Array.Copy(columnWidths, filterColumnWidths, System.Math.Min(columnWidths.Length, filterColumnWidths.Length))
			End If

			Dim preferredSize As Size = manager.CalculatePreferredSize(Me.BandInternal.GetCachedLayoutContainerCalcSize(), Nothing)
			cachedRowLayoutPreferredHeight = preferredSize.Height
			' The version is recorded last, so a failure above leaves the cache to be rebuilt
			' on the next call.
			verifiedRowLayoutVersion = Me.BandInternal.RowLayoutCacheVersion
		End If

		Return filterRowLayoutManager
	End Function ' GetFilterRowLayoutManager

#End Region 'LayoutManager

End Class 'UltraGridFilterRow

#Region "Layout Item Definition"

''' <summary>
''' Lays out one column's cell for a given row. Minimum size and visibility come from the
''' column. In a filter row, the preferred height is raised to the filter cell's ideal height.
''' </summary>
Friend Class CellLayoutItem
	Implements ILayoutItem

	Private _row As UltraGridRow = Nothing
	Private _column As UltraGridColumn = Nothing

	Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
		GridUtils.ValidateNull(row)
		GridUtils.ValidateNull(column)
		Me._row = row
		Me._column = column
	End Sub

	Friend ReadOnly Property Row() As UltraGridRow
		Get
			Return _row
		End Get
	End Property

	Friend ReadOnly Property Column() As UltraGridColumn
		Get
			Return _column
		End Get
	End Property

	Friend ReadOnly Property ColumnAsLayoutItem() As ILayoutItem
		Get
			Return _column
		End Get
	End Property

#Region "ILayoutItem"

	Public ReadOnly Property PreferredSize() As Size Implements ILayoutItem.PreferredSize
		Get
			Dim size As Size = ColumnAsLayoutItem.PreferredSize

			' For any other row, the column's preferred size is returned unchanged.
			If _row.IsFilterRow Then
				Dim filterRow As UltraGridFilterRow = CType(_row, UltraGridFilterRow)
				size.Height = System.Math.Max(size.Height, filterRow.GetIdealFilterCellHeight(_column))
			End If

			Return size
		End Get
	End Property

	Public ReadOnly Property MinimumSize() As Size Implements ILayoutItem.MinimumSize
		Get
			Return ColumnAsLayoutItem.MinimumSize
		End Get
	End Property

	Public ReadOnly Property IsVisible() As Boolean Implements ILayoutItem.IsVisible
		Get
			Return ColumnAsLayoutItem.IsVisible
		End Get
	End Property

#End Region 'ILayoutItem

End Class 'CellLayoutItem

#End Region 'Layout Item Definition
