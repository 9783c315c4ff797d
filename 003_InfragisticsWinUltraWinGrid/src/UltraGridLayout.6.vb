Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

Partial Public Class UltraGridLayout



    Private m_snaking As Boolean

    ' Used in UltraGridBand.PerformAutoSizeHelper to skip the last visible column
    ' while a column is pending to be scrolled into view.
    Private m_scrollColIntoViewPending As Boolean

    ' See the cell's OnActivated method for its use.
    Private m_textControlPositionDirty As Boolean

    Private m_dontUpdateWhenSelecting As Boolean

#Region "AddThis"

    ''' <summary>
    ''' Validates the RowScrollRegion object passed in. If passed in region belongs to a
    ''' different layout throws an exception.
    ''' </summary>
    ''' <param name="rowScrollRegionParam">Specifies the RowScrollRegion object to validate. Skips any validation if null.</param>
    ''' <returns>If rowScrollRegionParam is null then it returns ActiveRowScrollRegion. Otherwise returns validated 'rowScrollRegionParam'.</returns>
    Friend Function ValidateRowRegionParam(ByVal rowScrollRegionParam As RowScrollRegion) As RowScrollRegion
        Dim rowScrollRegion As RowScrollRegion = Nothing
        If rowScrollRegionParam IsNot Nothing Then
            rowScrollRegion = rowScrollRegionParam

            ' A region belonging to another layout is rejected.
            If rowScrollRegion.Layout IsNot Me Then
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_177"))
            End If
        Else
            ' With no region passed, the grid must be set to supply the active region.
            rowScrollRegion = Me._grid.ActiveRowScrollRegion
        End If

        ' Both paths can still give Nothing, which is reported as an invalid operation rather
        ' than returned.
        If rowScrollRegion Is Nothing Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_178"))
        End If

        Return rowScrollRegion
    End Function

#End Region

    Friend Property ScrollColIntoViewPending() As Boolean
        Get
            Return Me.m_scrollColIntoViewPending
        End Get
        Set(ByVal value As Boolean)
            Me.m_scrollColIntoViewPending = value
        End Set
    End Property

    ' Determines whether the borders can be merged with adjacent borders.
    '
    Friend Function CanMergeAdjacentBorders(ByVal borderStyle1 As UIElementBorderStyle, ByVal borderStyle2 As UIElementBorderStyle) As Boolean
        ' Styles that are equal get the same answer, so in effect both styles must be
        ' mergeable. The equality test only skips the second lookup.
        Return Me.CanMergeAdjacentBorders(borderStyle1) AndAlso _
            (borderStyle1 = borderStyle2 OrElse Me.CanMergeAdjacentBorders(borderStyle2))
    End Function

    Friend Function CanMergeAdjacentBorders(ByVal borderStyle As UIElementBorderStyle) As Boolean
        Select Case borderStyle
            Case UIElementBorderStyle.Dashed
                Return True
            ' On screen and outside flat mode these styles fall through to False.
            Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.InsetSoft, UIElementBorderStyle.RaisedSoft
                ' When printing or in flat mode these borders are drawn solid,
                ' so they can be merged.
                '
                If Me.IsPrintLayout OrElse (Me._grid IsNot Nothing AndAlso Me._grid.FlatMode) Then
                    Return True
                End If
            Case UIElementBorderStyle.Default, UIElementBorderStyle.Solid, UIElementBorderStyle.Dotted
                Return True
        End Select

        ' Any style not listed, such as Etched, never merges.
        Return False
    End Function

    Friend Function GetButtonThickness(ByVal buttonStyle As UIElementButtonStyle) As Integer
        ' Always 3, whatever the button style.
        Return 3
    End Function

    Friend Function GetBorderThickness(ByVal borderStyle As UIElementBorderStyle) As Integer
        Dim borderThickness As Integer = 0

        ' Styles not listed get thickness 0. InsetSoft and RaisedSoft are always 1. Inset,
        ' Raised and Etched are 2 on screen and 1 when printing or in flat mode.
        Select Case borderStyle
            Case UIElementBorderStyle.Default, UIElementBorderStyle.Solid, UIElementBorderStyle.Dotted, _
                 UIElementBorderStyle.Dashed, UIElementBorderStyle.InsetSoft, UIElementBorderStyle.RaisedSoft
                borderThickness = 1
            Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.Etched
                ' When printing or when in flat mode, just use a solid border.
                '
                If Me.IsPrintLayout OrElse (Me._grid IsNot Nothing AndAlso Me._grid.FlatMode) Then
                    borderThickness = 1
                Else
                    borderThickness = 2
                End If
        End Select

        Return borderThickness
    End Function

    ''' <summary>
    ''' Gets the size of all the images that are displayed in the grid.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property SizeOfImages() As Size
        Get
            If Me._grid IsNot Nothing Then
                Return Me._grid.GetSizeOfImages()
            End If

            Return New Size(0, 0)
        End Get
    End Property

    Friend ReadOnly Property RowScrollRange() As Integer
        Get
            ' 0 when the layout has no rows collection.
            Return If(Me.Rows IsNot Nothing, Me.Rows.ScrollCount, 0)
        End Get
    End Property

    Friend ReadOnly Property BandZero() As UltraGridBand
        Get
            ' Nothing when there are no bands.
            If Me._bands Is Nothing OrElse Me._bands.Count <= 0 Then
                Return Nothing
            End If

            Return Me._bands(0)
        End Get
    End Property

    Friend Function GetActiveColScrollRegion(ByVal initializeMetrics As Boolean) As ColScrollRegion
        If Me._grid IsNot Nothing Then
            Return Me._grid.GetActiveColScrollRegion(initializeMetrics)
        End If

        ' Without a grid, the layout's own region collection supplies the default active
        ' region.
        Dim regions As ColScrollRegionsCollection = Me.GetColScrollRegions(True)

        If regions Is Nothing Then
            Return Nothing
        End If

        If regions.Count < 1 Then
            Return Nothing
        End If

        Return regions.DefaultActiveRegion
    End Function

    Friend Function GetRowAtScrollPos(ByVal pos As Integer) As UltraGridRow
        If Me.Rows Is Nothing Then
            Return Nothing
        End If
        Return Me.Rows.GetRowAtScrollIndex(pos)
    End Function

    ''' <summary>
    ''' Gets the minimum row height. This takes into account row selector images and bands' minimum row heights.
    ''' </summary>
    Friend ReadOnly Property MinRowHeight() As Integer
        Get
            ' 10 is the result only when there are no bands.
            Dim minRowHeightValue As Integer = 10
            Dim bandsLocal As BandsCollection = Me._bands

            ' bands must be set; only an empty collection is handled.
            If bandsLocal.Count > 0 Then
                ' Band 0 seeds the minimum whatever its hidden state.
                minRowHeightValue = bandsLocal(0).GetMinRowHeight()

                For i As Integer = 1 To bandsLocal.Count - 1
                    If Not bandsLocal(i).HiddenResolved Then
                        minRowHeightValue = Math.Min(minRowHeightValue, bandsLocal(i).GetMinRowHeight())
                    End If
                Next
            End If
            Return minRowHeightValue
        End Get
    End Property

    ' cachedFontHeight and cachedBaseFontHeight are cached values used to
    ' speed up measuring strings.
    '
    Private ReadOnly Property FontDefault() As System.Drawing.Font
        Get
            ' Nothing when the layout has no grid; the measuring methods then return fixed
            ' sizes.
            Dim fontValue As System.Drawing.Font = Nothing
            If Me._grid IsNot Nothing Then
                fontValue = Me._grid.Font
            End If

            Return fontValue
        End Get
    End Property

    Friend Sub OnBaseFontChanged()
        ' Both caches treat values below 1 as empty, so zeroing forces a fresh measurement on
        ' the next read.
        Me.cachedFontHeight = 0
        Me.cachedBaseFontHeight = 0
        If Me._bands IsNot Nothing Then
            Me._bands.OnBaseFontChanged()
        End If
    End Sub

    Friend ReadOnly Property DefaultFontHeight() As Integer
        Get
            ' A value below 1 means not yet computed. OnBaseFontChanged resets it to 0. A
            ' fallback of 20 computed while no grid font exists is cached as well and stays
            ' until the next reset.
            If Me.cachedFontHeight < 1 Then
                If Me.HasAppearance Then
                    Dim appData As AppearanceData = Me.Appearance.Data
                    Me.cachedFontHeight = Me.CalculateFontHeight(appData)
                Else
                    ' CType gives Nothing a type so the Font overload is chosen; a bare
                    ' Nothing would match both overloads.
                    Me.cachedFontHeight = Me.CalculateFontHeight(CType(Nothing, System.Drawing.Font))
                End If
            End If

            Return Me.cachedFontHeight
        End Get
    End Property

    Friend Function CalculateFontHeight(ByRef appData As AppearanceData) As Integer
        Dim fontToUse As System.Drawing.Font = Me.FontDefault
        If fontToUse Is Nothing Then
            ' Without a grid font a fixed height of 20 is used.
            Return 20
        End If

        Dim appDataFont As System.Drawing.Font = Nothing
        If appData.HasFontData Then
            ' CreateFont can return null
            '
            appDataFont = appData.CreateFont(fontToUse)

            If appDataFont IsNot Nothing Then
                fontToUse = appDataFont
            End If
        End If

        ' fontToUse is a new Font when appearance data supplied one. The identity check in
        ' CalculateFontSize then neither reads nor fills the base-font cache.
        Dim retVal As Integer = Me.CalculateFontHeight(fontToUse)

        ' Only the font created here is disposed. The base font belongs to the grid and must
        ' stay alive.
        If appDataFont IsNot Nothing Then
            appDataFont.Dispose()
        End If

        Return retVal
    End Function

    Friend Function CalculateFontSize(ByRef appData As AppearanceData, ByVal text As String) As Size
        ' -1 selects the unbounded MeasureString call, since any maxWidth of 0 or less is
        ' treated as no limit.
        Return Me.CalculateFontSize(appData, text, -1)
    End Function

    Friend Function CalculateFontSize(ByRef appData As AppearanceData, ByVal text As String, ByVal maxWidth As Integer) As Size
        Dim fontToUse As System.Drawing.Font = Me.FontDefault
        If fontToUse Is Nothing Then
            ' Without a grid font a fixed 20 by 20 is returned.
            Return New Size(20, 20)
        End If

        Dim appDataFont As System.Drawing.Font = Nothing
        If appData.HasFontData Then
            ' CreateFont can return null
            '
            appDataFont = appData.CreateFont(fontToUse)

            If appDataFont IsNot Nothing Then
                fontToUse = appDataFont
            End If
        End If

        Dim retVal As Size = Me.CalculateFontSize(fontToUse, text, maxWidth)

        If appDataFont IsNot Nothing Then
            appDataFont.Dispose()
        End If

        Return retVal
    End Function

    Friend Function CalculateFontHeight(ByVal font As System.Drawing.Font) As Integer
        ' A Nothing text measures the sample string and lets the base-font cache apply.
        Return Me.CalculateFontSize(font, CType(Nothing, String)).Height
    End Function

    Friend Function CalculateFontSize(ByVal font As System.Drawing.Font, ByVal text As String) As Size
        Return Me.CalculateFontSize(font, text, -1)
    End Function

    Friend Function CalculateFontSize(ByVal font As System.Drawing.Font, ByVal text As String, ByVal maxWidth As Integer) As Size
        ' If the specified font equals the base font, then don't recalculate the
        ' font height but return the cached value instead.
        '
        Dim baseFont As System.Drawing.Font = Me.FontDefault
        ' The cache is used only when no text is given and the font is the base font object
        ' itself or Nothing. An equal but separate Font instance measures again. maxWidth is
        ' ignored on a cache hit.
        If text Is Nothing AndAlso _
            Me.cachedBaseFontHeight > 0 AndAlso _
            (font Is baseFont OrElse font Is Nothing) Then
            ' Width is 0 on a cache hit, while a fresh measurement returns the sample string's
            ' width. Only Height is meaningful when text is Nothing.
            Return New Size(0, Me.cachedBaseFontHeight)
        End If

        If font Is Nothing Then
            font = baseFont
        End If

        ' Reached only when neither a font nor a grid font exists.
        If font Is Nothing Then
            Return New Size(20, 20)
        End If

        ' Every GetCachedGraphics must be matched by the ReleaseCachedGraphics below.
        Dim gDC As System.Drawing.Graphics = Me.GetCachedGraphics()

        ' If a blank string is passed in for text then MeasureString returns a height that
        ' doesn't include the descender. So use a string that has a descender.
        '
        Dim retValue As Size

        If maxWidth <= 0 Then
            ' Size.Ceiling rounds each dimension up, so a measured height of 13.2 becomes 14.
            retValue = Size.Ceiling(DrawUtility.MeasureString(gDC, If(text Is Nothing, "lWg", text), font))
        Else
            retValue = Size.Ceiling(DrawUtility.MeasureString(gDC, If(text Is Nothing, "lWg", text), font, maxWidth))
        End If

        Me.ReleaseCachedGraphics(gDC)

        ' Storing the height only for the base font object keeps the cache valid for the grid
        ' font. A Nothing font was replaced by baseFont above, so it also fills the cache.
        If text Is Nothing AndAlso font Is baseFont Then
            Me.cachedBaseFontHeight = retValue.Height
        End If

        Return retValue
    End Function

    Friend ReadOnly Property ClientRect() As Rectangle
        Get
            ' The client rectangle is available only for a created, visible grid; otherwise
            ' this throws.
            If Me._grid Is Nothing OrElse _
                Not Me._grid.Created OrElse _
                Not Me._grid.Visible Then
                Throw New System.InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_179"))
            End If
            Return Me._grid.ClientRectangle
        End Get
    End Property

    Friend Property Snaking() As Boolean
        Get
            Return Me.m_snaking
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.m_snaking Then
                Me.m_snaking = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' TextControlPositionDirty flag.
    ''' </summary>
    Friend Property TextControlPositionDirty() As Boolean
        Get
            Return Me.m_textControlPositionDirty
        End Get
        Set(ByVal value As Boolean)
            Me.m_textControlPositionDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Used to prevent subsequent calls to Activate from resetting the ActiveRow on rows sharing the same collection when the reason the active row is being set is that the
    ''' current active row is being cleared because one of the other collections is being activated.
    ''' </summary>
    Friend Property DontUpdateWhenSelecting() As Boolean
        Get
            Return Me.m_dontUpdateWhenSelecting
        End Get
        Set(ByVal value As Boolean)
            Me.m_dontUpdateWhenSelecting = value
        End Set
    End Property

    ''' <summary>
    ''' Internal method for performing a grid action.
    ''' </summary>
    Friend Function PerformAction(ByVal actionCode As UltraGridAction, _
        ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        ' This is Nothing when the grid is not an UltraGrid. Actions that need the control
        ' then return False.
        Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

        ' first handle the action codes which are not navigation actions
        '
        Select Case actionCode
            Case UltraGridAction.ExpandRow
                ' Set the Expanded property of the row itself instead of setting it on the band,
                ' since commands are only for rows, not bands.
                '
                If Me.ActiveRow IsNot Nothing Then
                    Me.ActiveRow.Expanded = True
                End If

                ' The action counts as handled even when there is no active row.
                Return True
            Case UltraGridAction.CollapseRow
                ' Set the Expanded property of the row itself instead of setting it on the band,
                ' since commands are only for rows, not bands.
                '
                If Me.ActiveRow IsNot Nothing Then
                    Me.ActiveRow.Expanded = False
                End If

                Return True
            Case UltraGridAction.DeleteRows
                Me.DeleteSelectedRows(True)
                Return True
            ' Without an active cell this falls out of the Select and PerformAction returns
            ' False.
            Case UltraGridAction.UndoCell
                If Me.ActiveCell IsNot Nothing Then
                    Me.ActiveCell.CancelUpdate()
                    Return True
                End If
            ' Without an active row this falls out of the Select and PerformAction returns
            ' False.
            Case UltraGridAction.UndoRow
                ' If there are no cells in the row, then just cancel update of the row.
                '
                If Me.ActiveRow IsNot Nothing Then
                    Me.ActiveRow.CancelUpdate()
                    Return True
                End If
            Case UltraGridAction.ToggleEditMode
                ' this shouldn't cause an error if not active cell
                '
                If Me.ActiveCell IsNot Nothing Then
                    Me.ActiveCell.ToggleEditMode()
                End If
                Return True

            Case UltraGridAction.EnterEditMode
                ' this shouldn't cause an error if not active cell
                '
                If Me.ActiveCell IsNot Nothing Then
                    Me.ActiveCell.EnterEditMode(False)
                End If
                Return True

            Case UltraGridAction.ExitEditMode
                ' this shouldn't cause an error if not active cell
                '
                If Me.ActiveCell IsNot Nothing Then
                    Me.ActiveCell.ExitEditMode()
                End If
                Return True

            Case UltraGridAction.EnterEditModeAndDropdown
                ' first enter edit mode, without giving the control initial focus
                ' immediately after entering edit mode.
                '
                If Me.ActiveCell IsNot Nothing AndAlso _
                    Not Me.ActiveCell.EnterEditMode(False, True) Then
                    Me.ActiveCell.ShowDropDown()
                End If
                Return True

            Case UltraGridAction.ToggleDropdown
                If Me.ActiveCell IsNot Nothing Then
                    Me.ActiveCell.ToggleDropDown()
                End If
                Return True

            Case UltraGridAction.CloseDropdown
                If Me.ActiveCell IsNot Nothing Then
                    Me.ActiveCell.HideDropDown()
                End If
                Return True

            Case UltraGridAction.NextRegion
                Me.ActivateNextRegion()
                Return True

            Case UltraGridAction.PrevRegion
                Me.ActivatePreviousRegion()
                Return True

            Case UltraGridAction.DeactivateCell
                If gridControl Is Nothing Then
                    Return False
                End If

                gridControl.ActiveCell = Nothing
                Return True

            Case UltraGridAction.ActivateCell
                If gridControl Is Nothing Then
                    Return False
                End If

                ' Group-by rows have no cells, so they are left without an active cell.
                If Me.ActiveRow IsNot Nothing AndAlso Not Me.ActiveRow.IsGroupByRow Then
                    Dim newActiveCellFallback As UltraGridCell = Nothing

                    Dim first As UltraGridColumn = Me.ActiveRow.Band.GetFirstVisibleCol( _
                        Me._grid.ActiveColScrollRegion, False)

                    If first IsNot Nothing Then
                        newActiveCellFallback = Me.ActiveRow.Cells(first)

                        ' The loop stops on an enabled cell, on the current active cell even
                        ' if it is disabled, or when GetNextCell returns Nothing at the end of
                        ' the row.
                        While newActiveCellFallback IsNot Nothing
                            If newActiveCellFallback.IsDisabled AndAlso newActiveCellFallback IsNot Me.ActiveCell Then
                                ' spanBands, spanRows and spanParents are all False, so the
                                ' search stays within the active row.
                                newActiveCellFallback = Me.GetNextCell(True, Me.ActiveRow, newActiveCellFallback, _
                                    shiftKeyDown, ctlKeyDown, False, False, False)
                            Else
                                Exit While
                            End If
                        End While
                    End If

                    If newActiveCellFallback IsNot Nothing Then
                        gridControl.ActiveCell = newActiveCellFallback

                        ' If the active cell cannot be activated then the above assignment
                        ' of cell to ActiveCell will not result in a change in the ActiveCell
                        ' and we will not get the call to its hook method SetCursor() or
                        ' ValueChanged events. Therefore, we need to update here.
                        If newActiveCellFallback Is Me.ActiveCell Then
                            Me._grid.Update()
                        End If
                    End If
                End If
                Return True

            Case UltraGridAction.ToggleCheckbox
                ' The checkbox is toggled only when the cell can be modified. The action is
                ' still reported as handled.
                If Me.ActiveCell IsNot Nothing AndAlso Me.ActiveCell.CanBeModified Then
                    Me.ActiveCell.ToggleCheckBox()
                End If

                Return True

            Case UltraGridAction.CommitRow
                Dim row As UltraGridRow = Me.ActiveRow

                ' A filter row commits by applying its filters instead of updating data.
                If TypeOf row Is UltraGridFilterRow Then
                    Dim filterRow As UltraGridFilterRow = CType(row, UltraGridFilterRow)

                    filterRow.ApplyFilters()

                    Return True
                End If

                If row IsNot Nothing Then
                    ' don't auto insert if not at the end of the list
                    '
                    If row IsNot row.ParentCollection.CurrentAddRow OrElse row.ParentCollection.CurrentAddRowModifiedByUser Then
                        Dim activeCellHelper As UltraGridCell

                        activeCellHelper = Me.ActiveCell

                        ' first, exit edit mode without canceling. When UpdateRow is off
                        ' the value changes don't get applied otherwise.
                        '
                        If activeCellHelper IsNot Nothing AndAlso activeCellHelper.IsInEditMode Then
                            activeCellHelper.ExitEditMode(False, False)
                        End If

                        ' If exiting edit mode failed, then don't proceed.
                        '
                        activeCellHelper = Me.ActiveCell

                        If activeCellHelper Is Nothing OrElse Not activeCellHelper.IsInEditMode Then
                            ' If it's add row from template then add another add row from
                            ' template.
                            '
                            Dim addRowFromTemplate As Boolean = row.IsAddRowFromTemplate

                            row.Update()

                            activeCellHelper = Me.ActiveCell

                            ' A further template add row is added only while the committed row
                            ' is still active, the template location is not None, and every
                            ' ancestor is expanded.
                            If addRowFromTemplate AndAlso _
                                row Is Me.ActiveRow AndAlso _
                                CInt(TemplateAddRowLocation.None) <> CInt(row.ParentCollection.TemplateRowLocationResolved) AndAlso _
                                row.AllAncestorsExpanded Then
                                If activeCellHelper Is Nothing OrElse Not activeCellHelper.IsInEditMode Then
                                    row.ParentCollection.AddTemplateAddRowToDataList(True)
                                End If
                            End If

                            Return True
                        End If
                    End If
                End If

                ' Returns False with no active row, for an unmodified template add row, or
                ' when edit mode could not be left.
                Return False

            Case Else
                ' everything else is assumed to be a navigation action, so handle things a little differently
                '
                If gridControl Is Nothing Then
                    Return False
                End If

                Dim needsUpdateActionCode As Boolean = False
                Dim gridNeedsUpdate As Boolean = False

                Try
                    ' BeginUpdate is called only when the grid is not already updating.
                    ' needsUpdateActionCode records that this call owns the matching EndUpdate
                    ' in the Finally block. Nested BeginUpdate/EndUpdate pairs from an outer
                    ' caller stay balanced.
                    If Not gridControl.IsUpdating Then
                        If actionCode = UltraGridAction.PageUpRow OrElse _
                            actionCode = UltraGridAction.PageDownRow OrElse _
                            actionCode = UltraGridAction.PageUpCell OrElse _
                            actionCode = UltraGridAction.PageDownCell Then
                            ' need to wrap the paging actions in BeginUpdate/EndUpdate so if
                            ' multiple actions requiring a scroll happen we don't get flash
                            '
                            needsUpdateActionCode = True
                            gridControl.BeginUpdate()
                        End If
                    End If

                    ' save the previous state of the cell edit mode and active cell
                    '
                    Dim previousCellIsInEditMode As Boolean = (Me.ActiveCell IsNot Nothing AndAlso Me.ActiveCell.IsInEditMode)
                    Dim previousCellBand As UltraGridBand = If(Me.ActiveCell IsNot Nothing, Me.ActiveCell.Band, Nothing)

                    ' ask for target item
                    '
                    Dim itemToNavigateTo As GridItemBase = Me.GetSelectableItem(actionCode, shiftKeyDown, ctlKeyDown)

                    If itemToNavigateTo IsNot Nothing Then
                        ' if item is found, get row or cell objects and do processing
                        Dim sel As ISelectionStrategy = CType(Me.Grid, ISelectionManager).GetSelectionStrategy(CType(itemToNavigateTo, ISelectableItem))

                        If sel IsNot Nothing Then
                            Dim cellSelectCommand As Boolean = False

                            If actionCode = UltraGridAction.ToggleCellSel OrElse actionCode = UltraGridAction.ToggleRowSel Then
                                cellSelectCommand = True
                            End If

                            ' Before setting the active row, prevent subsequent calls to Activate
                            ' from resetting the ActiveRow on rows sharing the same collection.
                            '
                            Me.m_dontUpdateWhenSelecting = True

                            ' The return value of ProcessKeyBoardItem tells whether the navigation
                            ' occurred. The flag must be reset even if an error occurs.
                            '
                            Dim processed As Boolean = True
                            Try
                                processed = sel.ProcessKeyBoardItem(CType(itemToNavigateTo, ISelectableItem), shiftKeyDown, ctlKeyDown, cellSelectCommand)
                            Finally
                                ' End the dontUpdateWhenSelecting flag which was set above
                                Me.m_dontUpdateWhenSelecting = False
                            End Try

                            If processed Then
                                gridNeedsUpdate = True
                            End If

                            ' Toggle selection commands select without activating, so they
                            ' never start editing.
                            If Not cellSelectCommand Then
                                ' If a cell was activated by tabbing then put it into edit mode, so
                                ' the user can start typing the new value without having to first go
                                ' into edit mode.
                                '
                                If processed AndAlso _
                                    TypeOf itemToNavigateTo Is UltraGridCell AndAlso _
                                    (UltraGridAction.NextCellByTab = actionCode OrElse _
                                    UltraGridAction.PrevCellByTab = actionCode) Then
                                    Dim itmAsCell As UltraGridCell = CType(itemToNavigateTo, UltraGridCell)

                                    ' Edit mode carries over only when the previous cell was
                                    ' editing within the same band, or when the target band's
                                    ' click action edits. For example, tabbing from an editing
                                    ' band-0 cell into a band-1 cell whose CellClickAction is
                                    ' not an edit action leaves the new cell out of edit mode.
                                    If (previousCellIsInEditMode AndAlso previousCellBand Is itmAsCell.Band) OrElse _
                                        (itmAsCell.Band.CellClickActionResolved = CellClickAction.Edit OrElse _
                                        itmAsCell.Band.CellClickActionResolved = CellClickAction.EditAndSelectText) Then
                                        ' If clicking on the cell will put it into edit mode then do so.
                                        '
                                        itmAsCell.SetFocusAndActivate(False, True, True)
                                    End If
                                End If
                            End If

                            ' False here means the selection strategy declined the move; the
                            ' Finally block still runs.
                            Return processed
                        End If
                    End If
                Finally
                    ' EndUpdate is called only when this call began the update, even if
                    ' navigation threw.
                    If needsUpdateActionCode Then
                        gridControl.EndUpdate()
                    End If

                    ' This runs after EndUpdate, so the forced repaint does not happen while
                    ' this call still holds updates suspended.
                    If gridNeedsUpdate Then
                        gridControl.Update()
                    End If
                End Try

                ' Reached when there is no target item or no selection strategy for it.
                Return False
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Get the target item that the navigation code should proceed to. The item should be either a Row or a Cell
    ''' </summary>
    ''' <param name="actionCode">the input action code</param>
    ''' <param name="shiftKeyDown">used to determine whether to do multiselect operations or not</param>
    ''' <param name="ctlKeyDown">used to determine whether to do multiselect operations or not</param>
    ''' <returns>GridItemBase representing a ISelectableItem as the target item to navigate to</returns>
    Friend Function GetSelectableItem(ByVal actionCode As UltraGridAction, _
        ByRef shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As GridItemBase
        Dim newCell As UltraGridCell = Nothing

        Dim newRow As UltraGridRow = Nothing

        Select Case actionCode
            Case UltraGridAction.NextCellInBand, UltraGridAction.PrevCellInBand
                Dim [next] As Boolean

                If actionCode = UltraGridAction.NextCellInBand Then
                    [next] = True
                Else
                    [next] = False
                End If

                ' Test for ctl key down here
                '
                Dim [select] As Boolean = True

                ' Ctrl without Shift moves without selecting the target cell.
                If ctlKeyDown AndAlso Not shiftKeyDown Then
                    [select] = False
                End If

                ' Get the next cell within the same band.
                newCell = Me.GetNextCell([next], Me.ActiveRow, Me.ActiveCell, shiftKeyDown, ctlKeyDown, False, True, False, [select])

                Return newCell
            Case UltraGridAction.NextCell, UltraGridAction.PrevCell
                Dim [next] As Boolean

                If actionCode = UltraGridAction.NextCell Then
                    [next] = True
                Else
                    [next] = False
                End If

                Dim spanBands As Boolean = True

                ' Test to see if in multiselect mode
                '
                Dim [select] As Boolean = True

                If CType(Me._grid, ISelectionManager).GetSelectionStrategy(CType(Me.ActiveCell, ISelectableItem)).IsMultiSelect Then
                    ' Don't span bands if shift or ctl key is down.
                    If shiftKeyDown OrElse ctlKeyDown Then
                        spanBands = False
                    End If
                End If

                ' Test for ctl key down here
                '
                If ctlKeyDown AndAlso Not shiftKeyDown Then
                    [select] = False
                End If

                ' Get the next cell of maybe a different band.
                newCell = Me.GetNextCell([next], Me.ActiveRow, _
                    Me.ActiveCell, shiftKeyDown, ctlKeyDown, spanBands, True, True, [select])

                Return newCell

            Case UltraGridAction.NextCellByTab, UltraGridAction.PrevCellByTab
                Dim [next] As Boolean = (actionCode = UltraGridAction.NextCellByTab)

                Dim includeVisible As Boolean = True

                Dim includeDisabled As Boolean = True

                ' shiftKeyDown is ByRef, so clearing it here also clears it in PerformAction.
                ' ProcessKeyBoardItem then receives False, and Shift+Tab backwards does not
                ' extend the selection.
                If Not [next] Then
                    shiftKeyDown = False
                End If

                ' The final True is byTabKey, which lets GetNextCell commit the row and add a
                ' new one at the end.
                newCell = Me.GetNextCell([next], Me.ActiveRow, Me.ActiveCell, shiftKeyDown, ctlKeyDown, includeVisible, True, True, includeDisabled, True)

                Return newCell
            Case UltraGridAction.AboveCell, UltraGridAction.BelowCell
                Dim [next] As Boolean = (actionCode = UltraGridAction.BelowCell)

                Dim [select] As Boolean = True
                If ctlKeyDown AndAlso Not shiftKeyDown Then
                    [select] = False
                End If

                newCell = Me.GetAboveBelowCell([next], Me.ActiveRow, Me.ActiveCell, _
                    shiftKeyDown, ctlKeyDown, False, True, True, [select])

                Return newCell
            Case UltraGridAction.PageDownCell, UltraGridAction.PageUpCell
                If Me.ActiveCell IsNot Nothing Then
                    newRow = Me.PerformPageUpDownHelper(actionCode, Me.ActiveCell.Row)
                    ' A cell is returned only when the paged-to row is in the active cell's
                    ' band; otherwise Nothing.
                    newCell = If(newRow IsNot Nothing AndAlso newRow.Band Is Me.ActiveCell.Band, _
                        newRow.Cells(Me.ActiveCell.Column), _
                        Nothing)
                End If

                Return newCell
            Case UltraGridAction.FirstCellInRow, UltraGridAction.LastCellInRow
                If Me.ActiveRow IsNot Nothing Then
                    If Me.ActiveCell IsNot Nothing Then
                        If actionCode = UltraGridAction.FirstCellInRow Then
                            newCell = Me.GetFirstCellInRow( _
                                True, Me.ActiveRow, Me.ActiveCell, shiftKeyDown, ctlKeyDown)
                        Else
                            newCell = Me.GetFirstCellInRow( _
                                False, Me.ActiveRow, Me.ActiveCell, shiftKeyDown, ctlKeyDown)
                        End If
                    End If
                End If

                Return newCell
            Case UltraGridAction.FirstCellInBand, UltraGridAction.LastCellInBand
                If Me.ActiveRow IsNot Nothing Then
                    If Me.ActiveCell IsNot Nothing Then
                        If actionCode = UltraGridAction.FirstCellInBand Then
                            newCell = Me.GetFirstCellInBand( _
                                True, Me.ActiveRow, Me.ActiveCell, shiftKeyDown, ctlKeyDown)
                        Else
                            newCell = Me.GetFirstCellInBand( _
                                False, Me.ActiveRow, Me.ActiveCell, shiftKeyDown, ctlKeyDown)
                        End If
                    End If
                End If

                Return newCell
            Case UltraGridAction.FirstCellInGrid, UltraGridAction.LastCellInGrid
                If Me.ActiveRow IsNot Nothing Then
                    If Me.ActiveCell IsNot Nothing Then
                        If actionCode = UltraGridAction.FirstCellInGrid Then
                            newCell = Me.GetFirstCellInGrid(True, Me.ActiveCell)
                        Else
                            newCell = Me.GetFirstCellInGrid(False, Me.ActiveCell)
                        End If
                    End If
                End If

                Return newCell

            Case UltraGridAction.FirstRowInBand, UltraGridAction.LastRowInBand
                If actionCode = UltraGridAction.FirstRowInBand Then
                    newRow = Me.GetFirstRowInBand(True, Me.ActiveRow, shiftKeyDown, ctlKeyDown)
                Else
                    newRow = Me.GetFirstRowInBand(False, Me.ActiveRow, shiftKeyDown, ctlKeyDown)
                End If

                ' if the row was a root row, then we should scroll
                '
                If newRow IsNot Nothing Then
                    ' Only root-band rows scroll the active row region to its first or last
                    ' position.
                    If newRow.Band.IsRootBand Then
                        If Me.ActiveRowScrollRegion IsNot Nothing Then
                            Me.ActiveRowScrollRegion.KybdScroll(If(UltraGridAction.FirstRowInBand = actionCode, ScrollEventType.First, ScrollEventType.Last))
                        End If
                    End If
                End If

                Return newRow
            Case UltraGridAction.FirstRowInGrid, UltraGridAction.LastRowInGrid
                If actionCode = UltraGridAction.FirstRowInGrid Then
                    newRow = Me.GetFirstOrLastRowInGrid(True) ' return the first row at the top level of the grid
                Else
                    newRow = Me.GetFirstOrLastRowInGrid(False) ' return the last row in the grid
                End If

                If newRow IsNot Nothing Then
                    If Me.ActiveRowScrollRegion IsNot Nothing Then
                        Me.ActiveRowScrollRegion.KybdScroll(If(UltraGridAction.FirstRowInGrid = actionCode, ScrollEventType.First, ScrollEventType.Last))
                    End If
                End If

                Return newRow
            Case UltraGridAction.NextRow, UltraGridAction.PrevRow, UltraGridAction.NextRowByTab, UltraGridAction.PrevRowByTab
                Dim relation As NavigateType

                If actionCode = UltraGridAction.NextRow OrElse actionCode = UltraGridAction.NextRowByTab Then
                    relation = NavigateType.Next
                Else
                    relation = NavigateType.Prev
                End If

                Dim spanBands As Boolean = True

                ' If this is a ByTab event force shiftKeyDown to always be false so we
                ' won't extend the selection when navigating backwards with shift key down.
                '
                If actionCode = UltraGridAction.PrevRowByTab OrElse actionCode = UltraGridAction.NextRowByTab Then
                    spanBands = False
                    ' Through ByRef this also clears the caller's shiftKeyDown, so the
                    ' selection strategy sees the Tab navigation as unshifted.
                    shiftKeyDown = False
                ElseIf ctlKeyDown AndAlso Not shiftKeyDown Then
                    spanBands = False
                End If

                ' The spanParents parameter lets GetNextRow span up parent levels when
                ' the end row of the band is reached and bands are not spanned.
                ' Do include the disabled rows as well.
                '
                newRow = Me.GetNextRow(relation, Me.ActiveRow, shiftKeyDown, ctlKeyDown, True, True, spanBands)

                Return newRow
            Case UltraGridAction.AboveRow, UltraGridAction.BelowRow
                Dim relation As NavigateType

                If actionCode = UltraGridAction.BelowRow Then
                    relation = NavigateType.Below
                Else
                    relation = NavigateType.Above
                End If

                Dim spanBands As Boolean = True
                If ctlKeyDown AndAlso Not shiftKeyDown Then
                    spanBands = False
                End If

                newRow = Me.GetNextRow( _
                    relation, Me.ActiveRow, _
                    shiftKeyDown, ctlKeyDown, False, _
                    True, spanBands)

                Return newRow
            Case UltraGridAction.PageDownRow, UltraGridAction.PageUpRow
                newRow = Me.PerformPageUpDownHelper(actionCode, Me.ActiveRow)

                Return newRow

                ' select commands are not navigational actions. They don't activate the item, nor do they navigate;
                ' instead they just select the item, which could be a row or a cell.
            Case UltraGridAction.ToggleCellSel
                Return Me.ActiveCell
            Case UltraGridAction.ToggleRowSel
                Return Me.ActiveRow
            Case Else
                ' Unknown actions give Nothing, so PerformAction returns False.
                Return Nothing
        End Select
    End Function

#Region "GetNextCell"

    ' The spanParents parameter indicates whether ascension to the parent rows is allowed.

    ''' <summary>
    ''' Will return the next cell, given the current cell.
    ''' </summary>
    ''' <param name="next">Whether to move to the next or previous cell</param>
    ''' <param name="currentRow">the active row</param>
    ''' <param name="currentCell">the active cell</param>
    ''' <param name="shiftKeyDown">whether the shift key was pressed</param>
    ''' <param name="ctlKeyDown">whether the ctrl key was pressed</param>
    ''' <param name="spanBands">whether the navigation should continue to other bands if the actual current band is irrelevant</param>
    ''' <param name="spanRows">whether navigation should continue to other rows if the actual current row is irrelevant</param>
    ''' <param name="spanParents">whether the navigation should continue to the parent rows</param>
    ''' <returns>UltraGridCell representing the target cell to activate</returns>
    Friend Function GetNextCell( _
        ByVal [next] As Boolean, ByVal currentRow As UltraGridRow, ByVal currentCell As UltraGridCell, _
        ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean, ByVal spanBands As Boolean, ByVal spanRows As Boolean, ByVal spanParents As Boolean) As UltraGridCell
        ' select and byTabKey default to False, so this overload never adds rows.
        Return GetNextCell([next], currentRow, currentCell, shiftKeyDown, ctlKeyDown, spanBands, spanRows, spanParents, False, False)
    End Function

    ''' <summary>
    ''' Will return the next cell, given the current cell.
    ''' </summary>
    ''' <param name="next">Whether to move to the next or previous cell</param>
    ''' <param name="currentRow">the active row</param>
    ''' <param name="currentCell">the active cell</param>
    ''' <param name="shiftKeyDown">whether the shift key was pressed</param>
    ''' <param name="ctlKeyDown">whether the ctrl key was pressed</param>
    ''' <param name="spanBands">whether the navigation should continue to other bands if the actual current band is irrelevant</param>
    ''' <param name="spanRows">whether navigation should continue to other rows if the actual current row is irrelevant</param>
    ''' <param name="spanParents">whether the navigation should continue to the parent rows</param>
    ''' <param name="select">Whether to select the cell if it is found</param>
    ''' <returns>UltraGridCell representing the target cell to activate</returns>
    Friend Function GetNextCell( _
        ByVal [next] As Boolean, ByVal currentRow As UltraGridRow, ByVal currentCell As UltraGridCell, _
        ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean, ByVal spanBands As Boolean, ByVal spanRows As Boolean, ByVal spanParents As Boolean, ByVal [select] As Boolean) As UltraGridCell
        ' byTabKey defaults to False, so this overload never adds rows.
        Return GetNextCell([next], currentRow, currentCell, shiftKeyDown, ctlKeyDown, spanBands, spanRows, spanParents, [select], False)
    End Function

    ''' <summary>
    ''' Will return the next cell, given the current cell.
    ''' </summary>
    ''' <param name="next">Whether to move to the next or previous cell</param>
    ''' <param name="currentRow">the active row</param>
    ''' <param name="currentCell">the active cell</param>
    ''' <param name="shiftKeyDown">whether the shift key was pressed</param>
    ''' <param name="ctlKeyDown">whether the ctrl key was pressed</param>
    ''' <param name="spanBands">whether the navigation should continue to other bands if the actual current band is irrelevant</param>
    ''' <param name="spanRows">whether navigation should continue to other rows if the actual current row is irrelevant</param>
    ''' <param name="spanParents">whether the navigation should continue to the parent rows</param>
    ''' <param name="select">Whether to select the cell if it is found</param>
    ''' <param name="byTabKey">whether the navigation was caused by the tab key</param>
    ''' <returns>UltraGridCell representing the target cell to activate</returns>
    Friend Function GetNextCell( _
        ByVal [next] As Boolean, ByVal currentRow As UltraGridRow, ByVal currentCell As UltraGridCell, _
        ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean, ByVal spanBands As Boolean, ByVal spanRows As Boolean, ByVal spanParents As Boolean, ByVal [select] As Boolean, ByVal byTabKey As Boolean) As UltraGridCell
        Dim newRow As UltraGridRow = Nothing
        Dim newCell As UltraGridCell = Nothing

        Dim relation As NavigateType

        If [next] Then
            relation = NavigateType.Next
        Else
            relation = NavigateType.Prev
        End If

        ' Enhanced right/left arrow navigation for card view.
        '
        If currentRow IsNot Nothing AndAlso currentRow.IsCard Then
            ' Card rows force snaking on. Otherwise it is turned off unless Ctrl and Shift are
            ' both down. The value persists in the layout after this call returns.
            Me.m_snaking = True
        ElseIf Not ctlKeyDown OrElse Not shiftKeyDown Then
            Me.m_snaking = False
        End If

        ' if the related col is null, then there may be a possibility of entering a new row region.
        Dim newCol As UltraGridColumn = currentRow.Band.GetRelatedVisibleCol(currentCell.Column, relation, False)

        ' Only span rows if specified to do so.
        '
        If newCol Is Nothing AndAlso spanRows Then
            Dim isModifiedAddRowFromTemplate As Boolean = False
            If [next] Then
                ' Rows are committed or created only for Tab navigation from the real active
                ' cell. Arrow navigation and calls made for other cells always fall through to
                ' the row search.
                If byTabKey AndAlso currentCell IsNot Nothing AndAlso currentCell Is Me.ActiveCell Then
                    ' Don't add a new row if the current row is the add row and
                    ' the addrow style is Tab repeat.
                    '
                    If currentCell.Band.AllowAddNewResolved <> AllowAddNew.TabRepeat OrElse _
                        Not currentCell.Row.IsAddRow Then
                        ' At the end of the band, check whether the row is a modified add row
                        ' from template on top with tab repeat.
                        '
                        If currentCell.Row.IsModifiedAddRowFromTemplate AndAlso _
                            TemplateAddRowLocation.Top = currentCell.Row.ParentCollection.TemplateRowLocationResolved AndAlso _
                            AllowAddNew.TemplateOnTopWithTabRepeat = currentCell.Row.Band.AllowAddNewResolved Then
                            isModifiedAddRowFromTemplate = True
                        Else
                            GoTo TestForEndOfBand
                        End If
                    End If

                    'exit edit mode
                    currentCell.ExitEditMode()

                    ' If leaving edit mode did not take effect, Nothing is returned and no row
                    ' is committed or added.
                    If currentCell.IsInEditMode Then
                        Return Nothing
                    End If

                    'update the current Row
                    If Not currentCell.Row.Update() Then
                        Return Nothing
                    End If

                    If isModifiedAddRowFromTemplate Then
                        currentCell.Row.ParentCollection.AddTemplateAddRowToDataList(True)
                    Else
                        currentCell.Band.InternalAddNew()
                    End If

                    ' The result is whatever cell is active once the add has run, not a cell
                    ' computed by this search.
                    Return Me.ActiveCell
                End If
            End If

TestForEndOfBand:
            ' The loop keeps stepping through rows until a related column is found, spanRows
            ' is off, or no further row exists.
            Do
                newRow = Me.GetRelatedVisibleRow(currentRow, relation, spanBands, spanParents, False)

                If TypeOf newRow Is UltraGridGroupByRow Then
                    ' A group-by row has no cells. It becomes the starting point and newCol
                    ' stays Nothing, so the next pass moves past it.
                    currentRow = newRow
                ElseIf newRow IsNot Nothing Then
                    If newRow.IsCard Then
                        Me.m_snaking = True
                    Else
                        ' When the adjacent row is not in the same row scroll region then we are essentially
                        ' crossing a scroll region so move to the same column in the adjacent row. However
                        ' if it is in the same region then we aren't crossing a scroll region so don't move
                        ' to the same column.
                        If Me._grid.ActiveRowScrollRegion.GetPivotItem() Is Nothing _
                            OrElse newRow Is Me._grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                            Me.m_snaking = False
                        ElseIf currentRow Is Me._grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                            Me.m_snaking = True
                        End If
                    End If

                    currentRow = newRow

                    Dim relation2 As NavigateType

                    If [next] Then
                        relation2 = NavigateType.First
                    Else
                        relation2 = NavigateType.Last
                    End If

                    ' try to fix the column again
                    newCol = currentRow.Band.GetRelatedVisibleCol(currentCell.Column, relation2, False)
                End If
            Loop While newCol Is Nothing AndAlso spanRows AndAlso newRow IsNot Nothing
        End If

        ' If the search ends on a group-by row, or with no row or column, the result is
        ' Nothing.
        If newCol IsNot Nothing AndAlso currentRow IsNot Nothing AndAlso Not (TypeOf currentRow Is UltraGridGroupByRow) Then
            ' we've successfully found the next cell, but need to check for
            ' disabled cells and cells that can't be navigated to
            '
            newCell = currentRow.Cells(newCol)

            ' A disabled or non-navigable cell is skipped by recursing from that cell through
            ' the eight-argument overload, which passes False for select and byTabKey. Nested
            ' calls therefore never commit or add rows; only this outer call makes that
            ' decision, in the branch below. Each run of skipped cells adds one level of
            ' recursion.
            If newCell.IsDisabled OrElse _
                Not CType(Me._grid, ISelectionManager).GetSelectionStrategy(CType(newCell, ISelectableItem)).CanItemBeNavigatedTo(CType(newCell, ISelectableItem), shiftKeyDown, ctlKeyDown) Then
                ' get the next cell
                newCell = Me.GetNextCell([next], currentRow, newCell, shiftKeyDown, ctlKeyDown, spanBands, spanRows, spanParents)

                Dim isModifiedAddRowFromTemplate As Boolean = False

                If newCell Is Nothing Then
                    ' Don't add a new row if the current row is the add row and
                    ' the addrow style is Tab repeat. The current cell must also be in edit mode.
                    '
                    If [next] Then
                        If byTabKey AndAlso _
                            currentCell IsNot Nothing AndAlso _
                            (currentCell Is Me.ActiveCell AndAlso currentCell.IsInEditMode) Then
                            ' Same two cases as the column-end check above. This branch also
                            ' requires the active cell to still be in edit mode.
                            If currentCell.Band.AllowAddNewResolved <> AllowAddNew.TabRepeat OrElse _
                                Not currentCell.Row.IsAddRow Then
                                ' At the end of the band, check whether the row is a modified add row
                                ' from template on top with tab repeat.
                                '
                                If currentCell.Row.IsModifiedAddRowFromTemplate AndAlso _
                                    TemplateAddRowLocation.Top = currentCell.Row.ParentCollection.TemplateRowLocationResolved AndAlso _
                                    AllowAddNew.TemplateOnTopWithTabRepeat = currentCell.Row.Band.AllowAddNewResolved Then
                                    isModifiedAddRowFromTemplate = True
                                Else
                                    GoTo GetNextCellWrapup
                                End If
                            End If

                            'exit edit mode
                            currentCell.ExitEditMode()

                            If currentCell.IsInEditMode Then
                                Return Nothing
                            End If

                            'update the current Row
                            If Not currentCell.Row.Update() Then
                                Return Nothing
                            End If

                            If isModifiedAddRowFromTemplate Then
                                currentCell.Row.ParentCollection.AddTemplateAddRowToDataList(True)
                            Else
                                currentCell.Band.InternalAddNew()
                            End If

                            Return Me.ActiveCell
                        End If
                    End If
                End If
            End If
        End If

GetNextCellWrapup:

        ' Nothing means there is no further navigable cell in the allowed range, or no row
        ' could be added.
        Return newCell
    End Function

#End Region

End Class
