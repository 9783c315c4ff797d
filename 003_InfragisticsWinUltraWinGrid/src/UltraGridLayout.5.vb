' Keeps the grid layout's cached display state consistent after its override, add-new box,
' group-by box, collections or appearances change, and then passes each change on to listeners.
' OnSubObjectPropChanged finds the changed sub-object by reference identity. For the override it
' calls OnOverrideChanged, which picks the invalidations for the property id: cached band row
' heights, column scroll region metrics, visible rows, grid element children, and version
' counters. Version counters only mark cached data as stale, so the next verify pass rebuilds it.
' The rest of the class covers cloning and copying, clipping rectangles to the display control,
' access to the UI element, and resolving scroll regions.
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Resources
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Runtime.Serialization.Formatters

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinGrid.ValueTranslation
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinGrid.CalcEngine
Imports Infragistics.Win.UltraWinGrid.Design

Partial Public Class UltraGridLayout

#Region "OnOverrideChanged"

    ''' <summary>
    ''' Passing Nothing for band, as OnSubObjectPropChanged does, means the change applies to the
    ''' whole layout, so height caches are cleared on every band. A non-null band limits that
    ''' clearing to that band. Every call bumps the grand verify version, even when the property id
    ''' is not handled below.
    ''' </summary>
    Friend Sub OnOverrideChanged(ByVal propChange As PropChangeInfo, ByVal band As UltraGridBand)

        ' bump the grand verify version so that any cached pieces of configuration
        ' data get updated by the next verify
        '
        Me.BumpGrandVerifyVersion()

        ' Property ids from other enumerations, such as appearance ids, get no specific handling
        ' here; only the grand verify bump above applies to them.
        If Not (TypeOf propChange.PropId Is PropertyIds) Then
            Return
        End If

        ' Cast once and reused by the Select and the If tests in the large layout case.
        Dim propId As PropertyIds = DirectCast(propChange.PropId, PropertyIds)

        ' switch off the propertyId
        '
        Select Case propId
            ' These appearance and fixed-element properties can change how cells and rows are
            ' measured. Row heights, column metrics, cached cell child elements and row layout are
            ' all invalidated. DirtyGridElement(True) is the stronger form used throughout this
            ' method.
            Case PropertyIds.ActiveCellAppearance, PropertyIds.ActiveRowAppearance, _
                 PropertyIds.CellAppearance, PropertyIds.RowSelectorAppearance, _
                 PropertyIds.SelectecCellAppearance, PropertyIds.SelectedRowAppearance, _
                 PropertyIds.CellButtonAppearance, PropertyIds.CardCaptionAppearance, _
                 PropertyIds.ActiveCardCaptionAppearance, PropertyIds.SelectedCardCaptionAppearance, _
                 PropertyIds.FixedCellSeparatorColor, PropertyIds.FixedHeaderAppearance, _
                 PropertyIds.FixedCellAppearance, PropertyIds.FilteredOutRowAppearance, _
                 PropertyIds.FilteredOutCellAppearance, PropertyIds.FilteredInRowAppearance, _
                 PropertyIds.FilteredInCellAppearance

                ' Clears cached heights for the given band, or for every band when band is
                ' Nothing.
                ClearBandRowHeightMetrics(band)
                Me.DirtyGridElement(True)

                ' Tested against the field so that a change never forces the regions collection to
                ' be created.
                If Me._colScrollRegions IsNot Nothing Then
                    Me.GetColScrollRegions(False).DirtyMetrics()
                End If

                ' Cell child elements are cached under a version number; bumping it makes each
                ' cell rebuild its children on the next verify.
                Me.BumpCellChildElementsCacheVersion()
                Me.BumpRowLayoutVersion()

            ' For these appearances, a nested change to appearance id 4 takes the base-font path.
            ' When both the bands collection and a specific band exist, the bands collection
            ' handles it; otherwise the layout does. Any other nested change only dirties the grid
            ' element.
            Case PropertyIds.HeaderAppearance, PropertyIds.NullText, _
                 PropertyIds.RowPreviewAppearance, PropertyIds.RowAppearance, _
                 PropertyIds.RowAlternateAppearance, PropertyIds.GroupByColumnAppearance, _
                 PropertyIds.GroupByColumnHeaderAppearance, PropertyIds.RowSelectorHeaderAppearance

                ' FindPropId searches the nested change chain, so a change deep inside the
                ' appearance object is still found.
                If propChange.FindPropId(CType(4, AppearancePropIds)) IsNot Nothing Then
                    ' If we have the bands, let the bands collection handle the change
                    If (Me._bands IsNot Nothing) AndAlso (band IsNot Nothing) Then
                        _bands.OnBaseFontChanged()
                    Else
                        Me.OnBaseFontChanged()
                    End If
                Else
                    ' The plain DirtyGridElement() form is used here; the row-related appearances
                    ' below also drop cached cell child elements.
                    Me.DirtyGridElement()

                    ' Dirty the cache child elements.
                    If (PropertyIds.RowPreviewAppearance = DirectCast(propChange.PropId, PropertyIds)) _
                        OrElse (PropertyIds.RowAppearance = DirectCast(propChange.PropId, PropertyIds)) _
                        OrElse (PropertyIds.RowAlternateAppearance = DirectCast(propChange.PropId, PropertyIds)) Then
                        Me.BumpCellChildElementsCacheVersion()
                    End If
                End If

                ' Runs on both branches, so any change in this group invalidates row layout.
                Me.BumpRowLayoutVersion()

            ' Header border style changes header size, which affects column metrics and row
            ' layout, but not cell child elements.
            Case PropertyIds.BorderStyleHeader
                Me.DirtyGridElement()
                ' If we already have a column scroll regions collection then we don't
                '	want to force one to be created even if it's null.
                '
                If Me._colScrollRegions IsNot Nothing Then
                    Me.GetColScrollRegions(False).DirtyMetrics()
                End If

                Me.BumpRowLayoutVersion()

            ' Skipped when the layout has no grid, so a standalone layout, such as a clone, does
            ' no invalidation work. DirtyGridElement is called with both flags set here.
            Case PropertyIds.AllowUpdate, PropertyIds.AllowAddNew
                If Me._grid IsNot Nothing Then
                    ' Dirty the rows so that the row selectors reflect the
                    ' current edit state of the rows.
                    Me.DirtyGridElement(True, True)
                    Me.BumpScrollableRowCountVersion()
                End If

            ' Large group of properties that affect cell, row, filter-row, fixed-row, summary and
            ' special-row layout. They all share the full invalidation at the end. A few members
            ' get extra work first: padding and spacing clear heights early, fixed-row settings
            ' rebuild the fixed-row collections, and summary display area recounts scrollable
            ' rows.
            Case PropertyIds.CellPadding, PropertyIds.CellSpacing, _
                 PropertyIds.AllowColSizing, PropertyIds.BorderStyleCell, _
                 PropertyIds.BorderStyleRow, PropertyIds.Clear, _
                 PropertyIds.DefaultColWidth, PropertyIds.ExpansionIndicator, _
                 PropertyIds.RowSelectors, PropertyIds.GroupByRowAppearance, _
                 PropertyIds.GroupByRowPadding, PropertyIds.GroupByRowDescriptionMask, _
                 PropertyIds.ButtonStyle, PropertyIds.BorderStyleCard, _
                 PropertyIds.BorderStyleCardArea, PropertyIds.CardSpacing, _
                 PropertyIds.RowSelectorWidth, PropertyIds.LabelSpan, _
                 PropertyIds.MinimumCellSize, PropertyIds.BorderStyleRowSelector, _
                 PropertyIds.BorderStyleTemplateAddRow, PropertyIds.RowSelectorHeaderStyle, _
                 PropertyIds.SupportDataErrorInfo, PropertyIds.DataErrorRowAppearance, _
                 PropertyIds.DataErrorCellAppearance, PropertyIds.DataErrorRowSelectorAppearance, _
                 PropertyIds.SummaryDisplayArea, PropertyIds.FilterCellAppearance, _
                 PropertyIds.FilterOperandStyle, PropertyIds.FilterOperatorLocation, _
                 PropertyIds.FilterOperatorAppearance, PropertyIds.FilterOperatorDefaultValue, _
                 PropertyIds.BorderStyleFilterCell, PropertyIds.BorderStyleFilterOperator, _
                 PropertyIds.BorderStyleFilterRow, PropertyIds.BorderStyleSpecialRowSeparator, _
                 PropertyIds.FilterClearButtonAppearance, PropertyIds.FilterClearButtonLocation, _
                 PropertyIds.FilterCellAppearanceActive, PropertyIds.FilterRowAppearance, _
                 PropertyIds.FilterRowAppearanceActive, PropertyIds.FilterRowPromptAppearance, _
                 PropertyIds.FilterRowPrompt, PropertyIds.FilterRowSelectorAppearance, _
                 PropertyIds.FilterUIType, PropertyIds.FixedRowAppearance, _
                 PropertyIds.FixedRowCellAppearance, PropertyIds.FixedRowIndicator, _
                 PropertyIds.FixedRowSelectorAppearance, PropertyIds.FixedRowsLimit, _
                 PropertyIds.FixedRowSortOrder, PropertyIds.FixedRowStyle, _
                 PropertyIds.GroupBySummaryDisplayStyle, PropertyIds.SequenceFilterRow, _
                 PropertyIds.SequenceFixedAddRow, PropertyIds.SequenceSummaryRow, _
                 PropertyIds.SpecialRowSeparator, PropertyIds.SpecialRowSeparatorAppearance, _
                 PropertyIds.SpecialRowSeparatorHeight, PropertyIds.SummaryFooterSpacingAfter, _
                 PropertyIds.SummaryFooterSpacingBefore, PropertyIds.TemplateAddRowPromptAppearance, _
                 PropertyIds.TemplateAddRowPrompt, PropertyIds.FilterOperatorDropDownItems, _
                 PropertyIds.RowSelectorNumberStyle, PropertyIds.HeaderStyle, _
                 PropertyIds.RowSelectorStyle, PropertyIds.WrapHeaderText

                ' Cell padding and spacing change the cell area size, so the heights and column
                ' metrics are cleared before the shared steps below, which clear them again.
                If PropertyIds.CellPadding = propId OrElse PropertyIds.CellSpacing = propId Then
                    ClearBandRowHeightMetrics(band)
                    Me.DirtyGridElement(True)

                    ' If we already have a column scroll regions collection,
                    ' reinitialize its metrics since changing this property alters
                    ' the size of cell layout area.
                    '
                    If Me._colScrollRegions IsNot Nothing Then
                        Me._colScrollRegions.DirtyMetrics()
                    End If
                End If

                ' Fixed-row style, limit and sort order decide which rows are in the fixed-row
                ' collections, so those collections are rebuilt on the next verify.
                If PropertyIds.FixedRowStyle = propId OrElse PropertyIds.FixedRowsLimit = propId OrElse PropertyIds.FixedRowSortOrder = propId Then
                    Me.BumpFixedRowsCollectionsVersion()
                End If

                ' Summary display area can add or remove summary rows, which changes the count of
                ' scrollable rows.
                If PropertyIds.SummaryDisplayArea = propId Then
                    Me.BumpScrollableRowCountVersion()
                End If

                ' Passing Nothing bumps the editor verify version without naming one column, so
                ' editors are re-checked layout-wide.
                Me.BumpVerifyEditorVersionNumber(Nothing)
                Me._synchronizedColListsDirty = True

                If Me._colScrollRegions IsNot Nothing Then
                    Me.GetColScrollRegions(False).DirtyMetrics()
                End If

                ' This clearing, the visible-row dirtying and the dirty grid element after it are
                ' applied to every property in this group, not only the padding ones.
                ClearBandRowHeightMetrics(band)

                ' Visible rows already placed in the row scroll regions keep their old sizes
                ' unless dirtied here.
                If Me._rowScrollRegions IsNot Nothing Then
                    Me._rowScrollRegions.DirtyAllVisibleRows()
                End If

                Me.DirtyGridElement(True)
                Me.BumpCellChildElementsCacheVersion()
                Me.BumpRowLayoutVersion()

            ' Row height and spacing settings change only vertical metrics. Column scroll region
            ' metrics and cell child caches are left alone here.
            Case PropertyIds.DefaultRowHeight, PropertyIds.MinRowHeight, _
                 PropertyIds.RowSpacingBefore, PropertyIds.RowSpacingAfter, _
                 PropertyIds.GroupByRowSpacingBefore, PropertyIds.GroupByRowSpacingAfter, _
                 PropertyIds.TemplateAddRowSpacingBefore, PropertyIds.TemplateAddRowSpacingAfter, _
                 PropertyIds.GroupByRowExpansionStyle, PropertyIds.GroupByRowInitialExpansionState

                ClearBandRowHeightMetrics(band)
                If Me._rowScrollRegions IsNot Nothing Then
                    Me._rowScrollRegions.DirtyAllVisibleRows()
                End If
                Me.DirtyGridElement(True)

            ' Only the cell currently in edit mode shows this appearance, so only that item is
            ' invalidated; with no cell in edit mode nothing happens.
            Case PropertyIds.EditCellAppearance
                If Me.CellInEditMode IsNot Nothing Then
                    Me.CellInEditMode.InvalidateItem()
                End If

            ' The general appearance dirties the grid element and cell child caches, but does not
            ' clear row heights.
            Case PropertyIds.Appearance
                Me.DirtyGridElement(True)
                Me.BumpCellChildElementsCacheVersion()

            ' Hiding group-by columns changes the visible column set. The synchronized column
            ' lists are flagged through the property so its setter rules apply, and fixed headers
            ' are re-verified.
            Case PropertyIds.GroupByColumnsHidden
                If Me._colScrollRegions IsNot Nothing Then
                    Me.ColScrollRegions.DirtyMetrics()
                End If

                Me.SynchronizedColListsDirty = True
                Me.DirtyGridElement()
                Me.BumpRowLayoutVersion()
                Me.BumpFixedHeadersVerifyVersion()

            ' These settings change header or card-area chrome. Metrics and row layout are
            ' refreshed, and DirtyGridElement(False) is used.
            Case PropertyIds.AllowColSwapping, PropertyIds.AllowGroupSwapping, _
                 PropertyIds.CardAreaAppearance, PropertyIds.AllowRowFiltering, _
                 PropertyIds.AllowRowSummaries, PropertyIds.FixedHeaderIndicator

                If Me.ColScrollRegions IsNot Nothing Then
                    Me.ColScrollRegions.DirtyMetrics()
                End If

                Me.DirtyGridElement(False)
                Me.BumpRowLayoutVersion()

            ' Filter mode and action change which rows are filtered out and how many are
            ' scrollable. BumpScrollableRowCountVersion also dirties the grid element.
            Case PropertyIds.RowFilterMode, PropertyIds.RowFilterAction
                Me.BumpRowFiltersVersion()
                Me.BumpScrollableRowCountVersion()

            ' Summary footer and add-row appearances affect rows already on screen, so visible
            ' rows are dirtied along with the grid element.
            Case PropertyIds.SummaryFooterAppearance, PropertyIds.SummaryFooterCaptionAppearance, _
                 PropertyIds.SummaryValueAppearance, PropertyIds.BorderStyleSummaryFooter, _
                 PropertyIds.BorderStyleSummaryValue, PropertyIds.BorderStyleSummaryFooterCaption, _
                 PropertyIds.SummaryFooterCaptionVisible, PropertyIds.AddRowAppearance, _
                 PropertyIds.TemplateAddRowAppearance, PropertyIds.AddRowCellAppearance, _
                 PropertyIds.TemplateAddRowCellAppearance, PropertyIds.GroupBySummaryValueAppearance

                If Me._rowScrollRegions IsNot Nothing Then
                    Me._rowScrollRegions.DirtyAllVisibleRows()
                End If
                Me.DirtyGridElement(True)

            ' These settings change what each cell element contains, so cached cell children are
            ' dropped.
            Case PropertyIds.CellDisplayStyle, PropertyIds.ShowInkButton, PropertyIds.CellMultiLine
                Me.DirtyGridElement()
                Me.BumpCellChildElementsCacheVersion()

            Case PropertyIds.RowSizing
                Me.DirtyGridElement(True)

            ' Merged cell settings are resolved in a later verify pass, so only the merged-cell
            ' version is bumped here; no element is dirtied directly.
            Case PropertyIds.Fixed, PropertyIds.MergedCellAppearance, _
                 PropertyIds.MergedCellStyle, PropertyIds.MergedCellEvaluationType, _
                 PropertyIds.MergedCellContentArea
                ' Bump the mergedCellVerifyVersion which will cause us to update the
                ' cross band column information during the next verify pass.
                '
                Me.BumpMergedCellVersion()

            ' Sorting is redone lazily on the next verify that sees the new sort version.
            Case PropertyIds.SortComparisonType
                ' Bump the sort version number.
                '
                Me.BumpSortVersionNumber()

        End Select
    End Sub

#End Region ' OnOverrideChanged

#Region "ClearBandRowHeightMetrics"

    ''' <summary>
    ''' With a band, only that band's cached heights are cleared. With Nothing, every band in the
    ''' bands collection is cleared. When the collection does not exist yet, there are no cached
    ''' heights and nothing happens.
    ''' </summary>
    Friend Sub ClearBandRowHeightMetrics(ByVal band As UltraGridBand)
        If band IsNot Nothing Then
            band.ClearCachedHeightValues()
            Return
        End If

        If Me._bands Is Nothing Then
            Return
        End If

        ' Iterates by index over the current bands collection; an empty collection does nothing.
        For i As Integer = 0 To Me._bands.Count - 1
            Me._bands(i).ClearCachedHeightValues()
        Next
    End Sub

#End Region ' ClearBandRowHeightMetrics

#Region "OnSubObjectPropChanged"

    ''' <summary>
    ''' A method that derived classes must override to know when sub objects property collection changes.
    ''' </summary>
    ''' <param name="propChange">PropertyChangeInfo object containing the property that the sub object just changed. This
    ''' property change object becomes the parent of any new property change object created in response to this change.
    ''' </param>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Sources are compared by reference in a fixed order, and only the first matching branch
        ' runs. Appearance holders are checked last, and only when no named sub-object matched.
        If propChange.Source Is Me.overrideObj Then
            ' call a method to handle the change
            '
            Me.OnOverrideChanged(propChange, Nothing)

            ' and notify anybody listening to this layout
            '
            Me.NotifyPropChange(PropertyIds.Override, propChange)
        ElseIf propChange.Source Is Me._addNewBox Then
            ' Dirty the GridElement if necessary.
            Dim invalidateGridElement As Boolean = False
            ' Non-PropertyIds changes from the add-new box skip the invalidation below but are
            ' still forwarded.
            If TypeOf propChange.PropId Is PropertyIds Then
                Dim propId As PropertyIds = DirectCast(propChange.PropId, PropertyIds)

                ' Appearance, style, visibility and button appearance can change the box's size,
                ' so the whole grid element is dirtied; other properties only redraw the box's own
                ' children.
                Select Case propId
                    Case PropertyIds.Appearance, PropertyIds.AddNewBoxStyle, _
                         PropertyIds.Hidden, PropertyIds.ButtonAppearance
                        invalidateGridElement = True
                End Select

                If invalidateGridElement Then
                    Me.DirtyGridElement(True)
                Else
                    ' GetUIElement(False) returns the element without verifying it, so this
                    ' lighter path does not trigger a layout pass.
                    Dim element As UIElement = Me.GetUIElement(False)

                    If element IsNot Nothing Then
                        element = element.GetDescendant(GetType(AddNewBoxUIElement))
                        If element IsNot Nothing Then
                            element.DirtyChildElements()
                        End If
                    End If
                End If
            End If

            Me.NotifyPropChange(PropertyIds.AddNewBox, propChange)
        ElseIf propChange.Source Is Me._groupByBox Then
            ' Dirty the GridElement if necessary.
            Dim invalidateGridElement As Boolean = False
            ' Same pattern as the add-new box, but with the group-by box's own set of
            ' size-affecting properties and its own UI element type.
            If TypeOf propChange.PropId Is PropertyIds Then
                Dim propId As PropertyIds = DirectCast(propChange.PropId, PropertyIds)

                Select Case propId
                    Case PropertyIds.BandLabelBorderStyle, PropertyIds.ShowBandLabels, _
                         PropertyIds.Prompt, PropertyIds.Hidden, _
                         PropertyIds.AddNewBoxStyle, PropertyIds.Appearance, _
                         PropertyIds.GroupByBoxStyle, PropertyIds.ButtonAppearance
                        invalidateGridElement = True
                End Select

                If invalidateGridElement Then
                    Me.DirtyGridElement(True)
                Else
                    Dim element As UIElement = Me.GetUIElement(False)

                    If element IsNot Nothing Then
                        element = element.GetDescendant(GetType(GroupByBoxUIElement))
                        If element IsNot Nothing Then
                            element.DirtyChildElements()
                        End If
                    End If
                End If
            End If

            Me.NotifyPropChange(PropertyIds.GroupByBox, propChange)
        ElseIf propChange.Source Is Me._bands Then
            ' and notify anybody listening to this layout
            '
            Me.NotifyPropChange(PropertyIds.Bands, propChange)
        ElseIf propChange.Source Is Me._colScrollRegions Then
            ' notify anybody listening to this layout of the change
            '
            Me.NotifyPropChange(PropertyIds.ColScrollRegions, propChange)
        ElseIf propChange.Source Is Me._rowScrollRegions Then
            ' notify anybody listening to this layout of the change
            '
            Me.NotifyPropChange(PropertyIds.RowScrollRegions, propChange)
        ElseIf propChange.Source Is Me._valuelists Then
            ' and notify anybody listening to this layout
            '
            Me.NotifyPropChange(PropertyIds.ValueLists, propChange)
        ElseIf propChange.Source Is Me._appearances Then
            ' and notify anybody listening to this layout
            '
            Me.NotifyPropChange(CType(1000, AppearancePropIds), propChange)
        ElseIf propChange.Source Is Me._scrollbarLook Then
            ' The scrollbar look and the filter operator value list are only forwarded to
            ' listeners; nothing is invalidated locally.
            Me.NotifyPropChange(PropertyIds.ScrollBarLook, propChange)
        ElseIf propChange.Source Is Me._filterOperatorValueListAll Then
            Me.NotifyPropChange(PropertyIds.FilterOperatorsValueList, propChange)
        ElseIf Me._appearanceHolders IsNot Nothing Then
            ' The holder index identifies which layout appearance changed; a null slot or a holder
            ' with no appearance is skipped. The loop returns at the first match, so a change is
            ' handled at most once.
            For i As Integer = 0 To Me._appearanceHolders.Length - 1
                ' Check for null before calling HasAppearance
                If Me._appearanceHolders(i) IsNot Nothing AndAlso _
                    Me._appearanceHolders(i).HasAppearance AndAlso _
                    propChange.Source Is Me._appearanceHolders(i).RootAppearance Then

                    ' The three flags come from the nested change chain; any of them forces a full
                    ' grid element dirty below.
                    Dim fontChanged As Boolean = propChange.FindPropId(CType(4, AppearancePropIds)) IsNot Nothing
                    Dim fontSizeChanged As Boolean = propChange.FindPropId(CType(9, AppearancePropIds)) IsNot Nothing

                    Dim other As Boolean = propChange.FindPropId(CType(7, AppearancePropIds)) IsNot Nothing _
                        OrElse propChange.FindPropId(CType(8, AppearancePropIds)) IsNot Nothing
                    ' handle any special situtations here

                    Select Case i
                        ' Holder 0 gets extra handling. A change to appearance id 1 resyncs the
                        ' grid's back color, and any change to it re-runs the base-font logic.
                        Case 0
                            If CType(1, AppearancePropIds) = DirectCast(propChange.PropId, AppearancePropIds) Then
                                Me.SynchGridBackColor()
                            End If

                            Me.OnBaseFontChanged()
                    End Select

                    ' Dirty the GridElement when the font, font size or text alignment changes.
                    If fontChanged OrElse fontSizeChanged OrElse other Then
                        Me.DirtyGridElement(True)
                    End If

                    ' Clear the header height since the font may have changed
                    Me.ClearCachedCaptionHeight()

                    ' and notify anybody listening to this layout
                    '
                    Me.NotifyPropChange(AppearancePropIds(i), propChange)
                    ' Returning here stops the loop, so a root appearance shared by more than one
                    ' holder is handled only for the lowest index.
                    Return
                End If
            Next
        End If
    End Sub

#End Region ' OnSubObjectPropChanged

#Region "ClearCachedCaptionHeight"

    ''' <summary>
    ''' A value of 0 marks the caption height as not yet computed, so it is measured again when next
    ''' needed.
    ''' </summary>
    Friend Sub ClearCachedCaptionHeight()
        ' Reset the fontheight metric
        '
        Me._cachedCaptionHeight = 0
    End Sub

#End Region ' ClearCachedCaptionHeight

#Region "Clone/CopyFrom"

    ''' <summary>
    ''' Copies all property categories; same as Clone(PropertyCategories.All).
    ''' </summary>
    Public Function Clone() As UltraGridLayout
        Return Clone(PropertyCategories.All)
    End Function

    ''' <summary>
    ''' Returns a clone of this with the operation limited by the specified 'propertyCategories'.
    ''' </summary>
    ''' <param name="propertyCategories">Indicates which categories of properties should be cloned.</param>
    ''' <returns>A clone instance.</returns>
    '''	<remarks>
    '''	 <p class="body">The <b>Clone</b> method limits the cloning operation based on the specified <b>PropertyCategories</b>.
    '''	 <see cref="PropertyCategories"/>
    '''	 </p>
    '''	</remarks>
    Public Function Clone(ByVal propertyCategories As PropertyCategories) As UltraGridLayout
        ' The clone is a new layout that starts with no grid, and only the requested categories
        ' are copied into it from this layout.
        Dim retVal As UltraGridLayout = New UltraGridLayout()

        retVal.InitializeFrom(Me, propertyCategories)

        Return retVal
    End Function

    ''' <summary>
    ''' <p class="body">Copies the specified categories of properties of 
    ''' the <b>UltraGridLayout</b> specified in the 'source'.</p>
    ''' </summary>
    ''' <param name="source">
    ''' <p class="body">The source <b>UltraGridLayout</b> to copy from.</p>
    ''' </param>	
    Public Sub CopyFrom(ByVal source As UltraGridLayout)
        Me.CopyFrom(source, PropertyCategories.All)
    End Sub

    ''' <summary>
    ''' <p class="body">Copies the specified categories of properties of 
    ''' the <b>UltraGridLayout</b> specified in the 'source'.</p>
    ''' </summary>
    ''' <param name="source">
    ''' <p class="body">The source <b>UltraGridLayout</b> to copy from.</p>
    ''' </param>	
    ''' <param name="propertyCategories">
    ''' <p class="body">Indicates property categories that need to be copied.</p>
    ''' </param>	
    ''' <remarks>
    '''	 <p class="body">The <b>CopyFrom</b> method limits the copying operation based on the specified <b>PropertyCategories</b>.
    '''	 <see cref="PropertyCategories"/>.
    '''	 </p>
    '''	</remarks>
    Public Sub CopyFrom(ByVal source As UltraGridLayout, ByVal propertyCategories As PropertyCategories)
        ' The key is saved first and restored at the end, so copying never replaces this layout's
        ' own key with the source's. A null source returns before anything is changed.
        Dim savedKey As String = Me.Key

        If source Is Nothing Then
            Return
        End If

        ' Calc manager notifications are suspended so the many property changes during the copy
        ' are not reported one by one. The Finally block resumes them even if InitializeFrom
        ' throws.
        Me.SuspendCalcManagerNotifications()

        ' The flag is set only during InitializeFrom and is always cleared in the Finally block.
        Me._initializingAllSubItems = True

        Try
            Me.InitializeFrom(source, propertyCategories)
        Finally
            Me._initializingAllSubItems = False

            Me.ResumeCalcManagerNotifications()
        End Try

        Me.Key = savedKey
    End Sub

#End Region ' Clone/CopyFrom

#Region "ClipToParent"

    ''' <summary>
    ''' Clips in the parent's coordinates (clientCoords False).
    ''' </summary>
    Friend Sub ClipToParent(ByRef rectToClip As Rectangle)
        Me.ClipToParent(rectToClip, False)
    End Sub

    ''' <summary>
    ''' The result is the part of rectToClip inside the display control's bounds. When the two do
    ''' not overlap, Rectangle.Intersect gives an empty rectangle.
    ''' </summary>
    Friend Sub ClipToParent(ByRef rectToClip As Rectangle, ByVal clientCoords As Boolean)
        Dim parentRect As Rectangle = Me.Grid.ControlForGridDisplay.Bounds

        ' Bounds are in parent coordinates, so subtracting the control's location moves them into
        ' its client space. For example, bounds (10,20,300,200) become (0,0,300,200), and clipping
        ' (250,150,100,100) to them gives (250,150,50,50).
        If clientCoords Then
            Dim location As Point = Me.Grid.ControlForGridDisplay.Location
            parentRect.Offset(-location.X, -location.Y)
        End If

        rectToClip = Rectangle.Intersect(parentRect, rectToClip)
    End Sub

#End Region ' ClipToParent

#Region "SynchronizedColListsDirty"

    ''' <summary>
    ''' Reads the raw flag. The setter gives extra weight to setting it.
    ''' </summary>
    Friend Property SynchronizedColListsDirty() As Boolean
        Get
            Return Me._synchronizedColListsDirty
        End Get
        Set(ByVal value As Boolean)
            ' While the grid runs InitializeLayout, the flag is forced to True whatever value is
            ' given, so the lists are synchronized once layout initialization ends.
            If Me._grid IsNot Nothing AndAlso Me._grid.InInitializeLayout Then
                Me._synchronizedColListsDirty = True
                Return
            End If

            ' False is always stored. True is stored only when column scroll regions exist and are
            ' not initializing metrics. Setting True with no regions, or during metric
            ' initialization, leaves the previous value unchanged.
            If Not value OrElse (Me._colScrollRegions IsNot Nothing AndAlso Not Me._colScrollRegions.InitializingMetrics) Then
                Me._synchronizedColListsDirty = value
            End If
        End Set
    End Property

#End Region ' SynchronizedColListsDirty

#Region "GetColScrollRegions"
    ''' <summary>
    ''' The collection is always returned and is created on first access. Metrics are initialized
    ''' only when asked and when the grid has a handle, has drawn once and is not in
    ''' InitializeLayout. Otherwise the call just returns the collection.
    ''' </summary>
    Friend Function GetColScrollRegions(ByVal initializeMetrics As Boolean) As ColScrollRegionsCollection

        If initializeMetrics AndAlso _
            Me._grid IsNot Nothing AndAlso _
            Me._grid.IsHandleCreated AndAlso _
            Not Me._grid.FirstDraw AndAlso _
            Not Me._grid.InInitializeLayout Then
            Me.ColScrollRegions.InitializeMetrics()
        End If

        ' Use the ColScrollRegions public property instead of the private field
        ' because the public property initializes the collection if it's not been
        ' created yet.
        ' 
        Return Me.ColScrollRegions
    End Function
#End Region

#Region "ScrollableRowCountVersion"

    ''' <summary>
    ''' Consumers compare this counter with a stored copy to tell when the count of scrollable rows
    ''' must be recomputed.
    ''' </summary>
    Friend ReadOnly Property ScrollableRowCountVersion() As Integer
        Get
            Return Me._scrollableRowCountVersion
        End Get
    End Property

#End Region ' ScrollableRowCountVersion

#Region "BumpScrollableRowCountVersion"

    ''' <summary>
    ''' Bumping this counter also bumps the grand verify version and dirties the grid element, so
    ''' callers need not do either themselves.
    ''' </summary>
    Friend Sub BumpScrollableRowCountVersion()
        Me._scrollableRowCountVersion += 1

        Me.BumpGrandVerifyVersion()

        Me.DirtyGridElement(True)
    End Sub

#End Region ' BumpScrollableRowCountVersion

#Region "GetUIElement"
    ''' <summary>
    ''' Shorthand that never forces the element's rectangle to be re-initialized.
    ''' </summary>
    Friend Function GetUIElement(ByVal verify As Boolean) As UIElement
        Return Me.GetUIElement(verify, False)
    End Function
#End Region ' GetUIElement

#Region "EnsureUIElementRectInitialized"
    ''' <summary>
    ''' Re-initializes the element's rectangle when it does not match the display control's client
    ''' area. For example, with a 400x300 control and an element rect of (0,0,0,0),
    ''' GetUIElement(True, True) resets and verifies it. Nothing happens when there is no element.
    ''' </summary>
    Friend Sub EnsureUIElementRectInitialized()
        Dim uie As UIElement = Me.UIElement

        ' The first time a Grid is shown in a tabbed Form, it won't always initialize
        ' its Rect properly so we'll handle this here.
        '
        If uie IsNot Nothing Then
            If uie.Rect <> New Rectangle(0, 0, Me._grid.ControlForGridDisplay.Size.Width, Me._grid.ControlForGridDisplay.Size.Height) Then
                Me.GetUIElement(True, True)
            End If
        End If
    End Sub
#End Region ' EnsureUIElementRectInitialized

#Region "GetUIElement"

    ' The forceInitializeRect parameter is false by default.
    '
    Friend Function GetUIElement(ByVal verify As Boolean, ByVal forceInitializeRect As Boolean) As UIElement
        ' The UIElement property supplies the element; this method can re-initialize its rectangle
        ' and verify its children.
        Dim retVal As UIElement = Me.UIElement

        ' The rectangle is re-initialized only when the grid and its display control exist,
        ' because it is sized from that control.
        If forceInitializeRect AndAlso Me._grid IsNot Nothing AndAlso Me._grid.ControlForGridDisplay IsNot Nothing Then
            DirectCast(retVal, UltraGridUIElement).InternalInitializeRect(True)
        End If

        ' Verifying rebuilds any child elements marked dirty by the invalidation methods above.
        If verify Then
            retVal.VerifyChildElements(True)
        End If

        Return retVal
    End Function

#End Region ' GetUIElement

#Region "ActiveColScrollRegion"
    ''' <summary>
    ''' When the layout belongs to a grid, the grid's active region is returned. A standalone layout
    ''' falls back to its own collection's default active region, or Nothing when there are no
    ''' regions.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property ActiveColScrollRegion() As ColScrollRegion
        Get
            ' The grid owns the active region choice, so the layout's own default is used only
            ' without a grid.
            If Me._grid IsNot Nothing Then
                Return Me._grid.ActiveColScrollRegion
            End If

            Dim regions As ColScrollRegionsCollection = Me.ColScrollRegions

            If regions Is Nothing Then
                Return Nothing
            End If

            If regions.Count < 1 Then
                Return Nothing
            End If

            Return regions.DefaultActiveRegion
        End Get
    End Property

#End Region

#Region "ActiveRowScrollRegion"
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property ActiveRowScrollRegion() As RowScrollRegion
        Get
            ' Same rule as ActiveColScrollRegion, applied to row scroll regions.
            If Me._grid IsNot Nothing Then
                Return Me._grid.ActiveRowScrollRegion
            End If

            Dim regions As RowScrollRegionsCollection = Me.RowScrollRegions

            If regions Is Nothing Then
                Return Nothing
            End If

            If regions.Count < 1 Then
                Return Nothing
            End If

            Return regions.DefaultActiveRegion
        End Get
    End Property
#End Region ' ActiveRowScrollRegion

#Region "ValidateColRegionParam"
    ''' <summary>
    ''' Returns the given region, or the active column region when Nothing is passed. A region that
    ''' belongs to another layout throws InvalidOperationException. When neither gives a region,
    ''' that exception is also thrown. The caller therefore always receives a non-null region of
    ''' this layout.
    ''' </summary>
    Friend Function ValidateColRegionParam(ByVal colRegionParam As ColScrollRegion) As ColScrollRegion
        Dim result As ColScrollRegion = Nothing

        ' check to see if a scroll region param was passed in
        ' 
        If colRegionParam IsNot Nothing Then
            '	validate the column scroll region 
            ' 
            result = colRegionParam

            ' make sure the column scroll region is one of ours
            ' 
            If result.Layout IsNot Me Then
                Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_175"))
            End If

            ' Initializes metrics when conditions allow, so the validated region has current
            ' metrics before the caller uses it.
            Me.GetColScrollRegions(True)
        Else
            ' used the active scroll region
            ' 
            result = Me.GetActiveColScrollRegion(True)
        End If

        ' scroll region is required
        ' 
        If result Is Nothing Then
            ' Reached when no region was passed and no active region is available.
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_176"))
        End If

        Return result
    End Function
#End Region ' ValidateColRegionParam
End Class
