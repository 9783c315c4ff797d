' Implements keyboard navigation over grid rows and cells, deletion of the selected rows,
' popup-area geometry and cycling through scroll regions. GetRelatedVisibleRow is the stepping
' primitive: the up/down, next-row and first/last-in-band searches call it to move one visible row
' at a time. Each candidate row or cell is then rejected if it is disabled or the grid's selection
' strategy says it cannot be navigated to. The navigation methods also update the shared m_snaking
' flag from card rows and the active row scroll region's pivot item. Deletion runs
' DeleteSelectedRows into InternalDeleteRowsHelper, which checks the band's minimum row count,
' raises BeforeRowsDeleted, may prompt, deletes, then raises AfterRowsDeleted.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region

#Region "UltraGridLayout Class"

Partial Public Class UltraGridLayout

#Region "Private Variables and Properties"

#Region "Object References"


#End Region ' Object References

#Region "ViewStyle Implementation"

#End Region ' ViewStyle Implementation

#Region "General Use Variables"

    ''' <summary>
    ''' Exposed read-only through the GettingFirstCell property.
    ''' </summary>
    Private m_gettingFirstCell As Boolean
    ''' <summary>
    ''' Exposed read-only through the TogglingByKybd property.
    ''' </summary>
    Private m_togglingByKybd As Boolean

#End Region

#End Region ' Private Variables and Properties

#Region "Methods"
#Region "Internal Methods"

    ''' <summary>
    ''' Returns the cell reached by moving one step up or down from currentCell, or Nothing when no
    ''' reachable cell exists in that direction. Row-layout bands, card rows and ordinary rows each
    ''' take their own path below. spanBands and spanParents are handed to GetRelatedVisibleRow to
    ''' decide whether the search may leave the current band or parent. A candidate is returned only
    ''' if the selection strategy accepts it for the given shift and control state.
    ''' </summary>
    Friend Function GetAboveBelowCell(ByVal down As Boolean, ByVal currentRow As UltraGridRow, ByVal currentCell As UltraGridCell, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean, ByVal spanBands As Boolean, ByVal spanRows As Boolean, ByVal spanParents As Boolean, ByVal [select] As Boolean) As UltraGridCell
        Dim nextCell As UltraGridCell = Nothing
        Dim nextRow As UltraGridRow = Nothing
        Dim navType As NavigateType

        ' The direction flag is turned into a NavigateType so it can be passed straight to
        ' GetRelatedVisibleRow.
        If down Then
            navType = NavigateType.Below
        Else
            navType = NavigateType.Above
        End If

        ' Snaking is turned on if the current row is a card row. Otherwise it is reset,
        ' unless control and shift are pressed, which selects a snake block.
        '
        If Not currentRow Is Nothing AndAlso currentRow.IsCard Then
            m_snaking = True
        ElseIf Not ctlKeyDown OrElse Not shiftKeyDown Then
            m_snaking = False
        End If

        ' In a row layout, columns can be stacked vertically inside one row, so the search first
        ' looks at other cells of the same row before moving to neighbouring rows.
        If currentCell.Band.UseRowLayoutResolved Then
            If currentCell Is Nothing Then
                Return Nothing
            End If

            ' The scan starts at currentRow, or at the cell's own row when no row is given.
            Dim iterationRow As UltraGridRow = If(currentRow, currentCell.Row)
            While iterationRow IsNot Nothing
                ' The vertical order always comes from the current cell's band, so rows reached
                ' later are also scanned with that band's columns.
                Dim headerColumns As HeadersCollection = currentCell.Band.LayoutOrderedVisibleColumnHeadersVertical
                If headerColumns Is Nothing Then
                    Exit While
                End If
                Dim seenActiveCell As Boolean = False
                ' The scan direction follows the move: with 4 headers, Above visits indexes 3, 2,
                ' 1, 0 and Below visits 0, 1, 2, 3.
                For n As Integer = If(NavigateType.Above = navType, headerColumns.Count - 1, 0) _
                    To If(NavigateType.Above = navType, 0, headerColumns.Count - 1) _
                    Step If(NavigateType.Above = navType, -1, 1)
                    Dim nextColumn As UltraGridColumn = headerColumns(n).GetFirstVisibleCol(False)

                    If nextColumn Is Nothing Then
                        Continue For
                    End If

                    ' In the starting row, only columns after the current one in scan order are
                    ' candidates; seenActiveCell becomes True when the scan passes the current
                    ' column. In any other row every column is a candidate.
                    If seenActiveCell OrElse iterationRow IsNot currentCell.Row Then
                        If nextColumn Is Nothing Then
                            Continue For
                        End If

                        ' While extending a selection with shift in the starting row, a candidate
                        ' must lie strictly above (or below) the current column. For example, with
                        ' the current OriginY at 2, Above skips every column whose OriginY is 2 or
                        ' more.
                        If [select] AndAlso shiftKeyDown AndAlso iterationRow Is currentCell.Row Then
                            If NavigateType.Above = navType Then
                                If nextColumn.RowLayoutColumnInfo.OriginYResolved >= currentCell.Column.RowLayoutColumnInfo.OriginYResolved Then Continue For
                            Else
                                If nextColumn.RowLayoutColumnInfo.OriginYResolved <= currentCell.Column.RowLayoutColumnInfo.OriginYResolved Then Continue For
                            End If
                        ElseIf [select] AndAlso shiftKeyDown Then
                            ' While extending a selection into another row, Above skips columns
                            ' that start to the right of the current column, and Below skips those
                            ' that start to its left.
                            If NavigateType.Above = navType Then
                                If nextColumn.RowLayoutColumnInfo.OriginXResolved > currentCell.Column.RowLayoutColumnInfo.OriginXResolved Then Continue For
                            Else
                                If nextColumn.RowLayoutColumnInfo.OriginXResolved < currentCell.Column.RowLayoutColumnInfo.OriginXResolved Then Continue For
                            End If
                        ElseIf RowLayoutCellNavigation.Adjacent = nextColumn.Band.RowLayoutCellNavigationVerticalResolved AndAlso (
                            Not LayoutUtility.Intersects(nextColumn.RowLayoutColumnInfo.OriginXResolved, nextColumn.RowLayoutColumnInfo.SpanXResolved, currentCell.Column.RowLayoutColumnInfo.OriginXResolved, currentCell.Column.RowLayoutColumnInfo.SpanXResolved) OrElse
                            (iterationRow Is currentCell.Row AndAlso
                            If(NavigateType.Above = navType,
                                nextColumn.RowLayoutColumnInfo.OriginYResolved >= currentCell.Column.RowLayoutColumnInfo.OriginYResolved,
                                nextColumn.RowLayoutColumnInfo.OriginYResolved <= currentCell.Column.RowLayoutColumnInfo.OriginYResolved))) Then
                            ' With Adjacent vertical navigation, a column is skipped when its
                            ' horizontal extent does not overlap the current column's. In the
                            ' starting row, it is also skipped when it does not lie strictly on
                            ' the far side of the current column.
                            Continue For
                        End If

                        nextCell = iterationRow.Cells(nextColumn)
                        ' The strategy is looked up for the current cell, not the candidate.
                        ' Without a grid there is no strategy and the first candidate that
                        ' survives the filters is returned.
                        Dim strategy As ISelectionStrategy = If(_grid IsNot Nothing, DirectCast(_grid, ISelectionManager).GetSelectionStrategy(currentCell), Nothing)
                        If strategy Is Nothing OrElse strategy.CanItemBeNavigatedTo(nextCell, shiftKeyDown, ctlKeyDown) Then
                            Return nextCell
                        End If

                    ElseIf nextColumn Is currentCell.Column Then
                        seenActiveCell = True
                    End If
                Next n
                ' Nothing usable was found in this row, so the search moves to the next related
                ' visible row in the same direction. That row is scanned in full because it is no
                ' longer the current cell's row.
                iterationRow = GetRelatedVisibleRow(iterationRow, navType, spanBands, spanParents, False)
            End While
            ' The rows ran out without a navigable cell.
            Return Nothing
        End If

        ' In a card, vertical movement walks the card's cells in order through GetNextCell. Only
        ' when that returns Nothing does the search step to the adjacent card.
        If Not currentRow Is Nothing AndAlso currentRow.IsCard Then
            Do
                ' Get next cell. To be able to navigate out of cardview band we need to pass 
                ' the spanBands flag for the 'spanColBands' parameter.
                '
                nextCell = GetNextCell(down, currentRow, currentCell, shiftKeyDown, ctlKeyDown, _
                    False, False, False, [select], False)

                If Not nextCell Is Nothing Then
                    ' If we found a next cell then get out of the loop.
                    '
                    Return nextCell
                Else
                    nextRow = GetRelatedVisibleRow(currentRow, navType, spanBands, spanParents, False)
                End If

                If Not nextRow Is Nothing Then
                    currentRow = nextRow
                    Dim nextColumn As UltraGridColumn
                    ' On entering the next card, moving down starts at its first visible column
                    ' and moving up at its last, so the cell order continues across cards.
                    If down Then
                        nextColumn = currentRow.Band.GetFirstVisibleCol(Me.ActiveColScrollRegion, False)
                    Else
                        nextColumn = currentRow.Band.GetLastVisibleCol(Me.ActiveColScrollRegion, False)
                    End If

                    If Not nextColumn Is Nothing Then
                        nextCell = currentRow.Cells(nextColumn)
                    Else
                        ' When the card's band has no visible column in the active column scroll
                        ' region, the first cell of the row is used instead.
                        nextCell = currentRow.Cells(0)
                    End If

                    ' If this entry cell is disabled or refused by the selection strategy, the
                    ' loop runs again, starting from the new card.
                    If Not nextCell Is Nothing AndAlso Not nextCell.IsDisabled AndAlso DirectCast(_grid, ISelectionManager).GetSelectionStrategy(nextCell).CanItemBeNavigatedTo(nextCell, shiftKeyDown, ctlKeyDown) Then
                        Return nextCell
                    End If

                Else
                    ' If we get here, we got to the 1st or last card in the band.
                    '
                    Return Nothing
                End If

            Loop While Not nextCell Is Nothing

        Else
            ' For ordinary rows, the search keeps the same column and steps one related visible
            ' row at a time until it finds an enabled, navigable cell or runs out of rows.
            Do
                nextRow = GetRelatedVisibleRow(currentRow, navType, spanBands, spanParents, _
                    False)

                If Not nextRow Is Nothing Then

                    ' If the next row will be snake block's pivot item, then terminate the block.
                    '
                    If Nothing Is _grid.ActiveRowScrollRegion.GetPivotItem() OrElse nextRow Is _grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                        m_snaking = False
                    End If

                    currentRow = nextRow
                    ' If the new row yields no cell for this column, the loop condition fails and
                    ' Nothing is returned.
                    nextCell = currentRow.Cells(currentCell.Column)

                    If Not nextCell Is Nothing AndAlso Not nextCell.IsDisabled AndAlso DirectCast(_grid, ISelectionManager).GetSelectionStrategy(nextCell).CanItemBeNavigatedTo(nextCell, shiftKeyDown, ctlKeyDown) Then
                        Exit Do
                    End If
                Else
                    ' If we get here, we got to the 1st or last row in the band.
                    '
                    nextCell = Nothing
                    Exit Do
                End If
            Loop While Not nextCell Is Nothing ' Loop while we have not found a valid cell.
        End If

        Return nextCell
    End Function

    ''' <summary>
    ''' Steps from currentRow in the given direction until it reaches an enabled row that the
    ''' selection strategy accepts. It returns that row, or Nothing once GetRelatedVisibleRow has no
    ''' further row. Each step also updates m_snaking: leaving a card row turns it on, reaching the
    ''' pivot row or having no pivot turns it off, and leaving the pivot row turns it on.
    ''' </summary>
    Friend Function GetNextRow(ByVal navType As NavigateType, ByVal currentRow As UltraGridRow, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean, ByVal spanBands As Boolean, ByVal spanParents As Boolean, ByVal [select] As Boolean) As UltraGridRow

        Dim newRow As UltraGridRow = Nothing

        Do

            newRow = GetRelatedVisibleRow(currentRow, navType, spanBands, spanParents, False)

            If Not newRow Is Nothing Then
                If Not currentRow Is Nothing AndAlso currentRow.IsCard Then
                    m_snaking = True
                ElseIf Nothing Is _grid.ActiveRowScrollRegion.GetPivotItem() OrElse newRow Is _grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                    m_snaking = False
                ElseIf currentRow Is _grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                    m_snaking = True
                End If

                ' currentRow advances even when the new row is rejected, so the next pass
                ' continues from there instead of retrying the same row.
                currentRow = newRow
            End If
        Loop While Not newRow Is Nothing AndAlso (currentRow.IsDisabled OrElse Not DirectCast(_grid, ISelectionManager).GetSelectionStrategy(newRow).CanItemBeNavigatedTo(currentRow, shiftKeyDown, ctlKeyDown))

        Return newRow
    End Function

    ''' <summary>
    ''' Finds the first or last navigable cell in activeRow, as used for moves to the start or end
    ''' of a row. It begins at the band's first or last visible column. If that cell is disabled or
    ''' refused, it walks inward with GetNextCell (forward from the first, backward from the last).
    ''' The walk stops at activeCell when no earlier cell qualifies, so the active cell itself can
    ''' be returned.
    ''' </summary>
    Friend Function GetFirstCellInRow(ByVal first As Boolean, _
                                      ByVal activeRow As UltraGridRow, _
                                      ByVal activeCell As UltraGridCell, _
                                      ByVal shiftKeyDown As Boolean, _
                                      ByVal ctlKeyDown As Boolean) As UltraGridCell

        Dim cell As UltraGridCell = Nothing
        Dim navType As NavigateType
        Dim nextColumn As UltraGridColumn = Nothing
        Dim forward As Boolean

        If first Then
            navType = NavigateType.First
            forward = True
        Else
            navType = NavigateType.Last
            forward = False
        End If

        ' A band with no visible column in that direction leaves nextColumn as Nothing, and the
        ' method returns Nothing.
        nextColumn = activeRow.Band.GetRelatedVisibleCol(activeCell.Column, navType, False)

        If Not nextColumn Is Nothing Then
            cell = activeRow.Cells(nextColumn)

            Do While Not cell Is Nothing AndAlso _
            (cell.IsDisabled OrElse Not DirectCast(_grid, ISelectionManager).GetSelectionStrategy(cell).CanItemBeNavigatedTo(cell, shiftKeyDown, ctlKeyDown)) AndAlso Not cell Is activeCell

                cell = GetNextCell(forward, activeRow, cell, shiftKeyDown, ctlKeyDown, False, False, False)

            Loop ' while

        End If

        Return cell
    End Function

    ''' <summary>
    ''' Finds the cell in activeCell's column on the first or last sibling row of activeRow, special
    ''' rows included. When activeRow has no sibling in that direction, it is already at the edge
    ''' and is used itself. A disabled or refused cell is replaced by walking with GetNextCell until
    ''' a usable cell, activeCell or Nothing is reached.
    ''' </summary>
    Friend Function GetFirstCellInBand(ByVal first As Boolean, _
                                      ByVal activeRow As UltraGridRow, _
                                      ByVal activeCell As UltraGridCell, _
                                      ByVal shiftKeyDown As Boolean, _
                                      ByVal ctlKeyDown As Boolean) As UltraGridCell

        Dim cell As UltraGridCell = Nothing
        Dim row As UltraGridRow = Nothing
        Dim hasNext As Boolean = False
        Dim forward As Boolean = False

        If first Then

            hasNext = activeRow.HasPrevSibling(forward, IncludeRowTypes.SpecialRows)

            If hasNext Then
                row = activeRow.GetSibling(SiblingRow.First, forward, False, IncludeRowTypes.SpecialRows)
            Else
                row = activeRow
            End If

        Else

            hasNext = activeRow.HasNextSibling(forward, IncludeRowTypes.SpecialRows)

            If hasNext Then
                row = activeRow.GetSibling(SiblingRow.Last, forward, False, IncludeRowTypes.SpecialRows)
            Else
                row = activeRow
            End If

        End If

        ' The column is kept, so the move jumps vertically to the band's edge row without changing
        ' column.
        cell = row.Cells(activeCell.Column)

        Do While Not cell Is Nothing AndAlso _
        (cell.IsDisabled OrElse Not DirectCast(_grid, ISelectionManager).GetSelectionStrategy(cell).CanItemBeNavigatedTo(cell, shiftKeyDown, ctlKeyDown)) AndAlso Not cell Is activeCell

            cell = GetNextCell(first, activeRow, cell, shiftKeyDown, ctlKeyDown, False, False, False)

        Loop ' while

        Return cell
    End Function

    ''' <summary>
    ''' Finds the first cell of the grid's first row, or the last cell of the view style's last row.
    ''' Group-by rows are skipped inward because they hold no data cells. Shift and control are
    ''' treated as released throughout.
    ''' </summary>
    Friend Function GetFirstCellInGrid(ByVal first As Boolean, ByVal activeCell As UltraGridCell) As UltraGridCell

        Dim cell As UltraGridCell = Nothing
        Dim row As UltraGridRow = Nothing
        Dim column As UltraGridColumn

        If first Then

            row = _grid.GetRow(ChildRow.First)
            ' The column is chosen from the edge row's band before any group-by rows are skipped.
            column = row.Band.GetFirstVisibleCol(Nothing, False)
        Else
            Dim viewStyleBase As ViewStyleBase = Me.ViewStyleImpl
            ' Without a view style there is no known last row, so nothing can be returned.
            If (viewStyleBase Is Nothing) Then
                Return Nothing
            End If
            row = viewStyleBase.LastRow
            column = row.Band.GetLastVisibleCol(Nothing, False)

        End If

        ' Group-by rows are stepped over toward the inside of the grid: forward from the top,
        ' backward from the bottom.
        Do While TypeOf row Is UltraGridGroupByRow

            If first Then
                row = row.GetNextVisibleRow()
            Else
                row = row.GetPrevVisibleRow()
            End If

        Loop

        ' Skipping group-by rows can run past every row, for example when the grid holds only
        ' group-by rows.
        If row Is Nothing Then
            Return Nothing
        End If

        cell = row.Cells(column)

        ' As in the other first/last searches, the walk stops on reaching activeCell, on Nothing,
        ' or on a usable cell.
        Do While Not cell Is Nothing AndAlso _
        (cell.IsDisabled OrElse Not DirectCast(_grid, ISelectionManager).GetSelectionStrategy(cell).CanItemBeNavigatedTo(cell, False, False)) AndAlso Not cell Is activeCell

            cell = GetNextCell(first, row, cell, False, False, False, False, False)

        Loop ' While

        Return cell
    End Function

    ''' <summary>
    ''' Returns the first or last sibling row of activeRow (special rows included) that is enabled
    ''' and accepted by the selection strategy. The search starts at the edge sibling and moves
    ''' inward through GetNextRow. It stops early if it reaches activeRow.
    ''' </summary>
    Friend Function GetFirstRowInBand(ByVal first As Boolean, _
                                      ByVal activeRow As UltraGridRow, _
                                      ByVal shiftKeyDown As Boolean, _
                                      ByVal ctlKeyDown As Boolean) As UltraGridRow

        Dim row As UltraGridRow = Nothing
        Dim forward As Boolean = False
        Dim hasNext As Boolean = False

        Dim navType As NavigateType

        If first Then
            ' Starting from the first sibling, the search has to move forward (Next); starting
            ' from the last, it moves backward (Prev).
            navType = NavigateType.Next
            hasNext = activeRow.HasPrevSibling(forward, IncludeRowTypes.SpecialRows)
            If hasNext Then
                row = activeRow.GetSibling(SiblingRow.First, forward, False, IncludeRowTypes.SpecialRows)
            Else
                row = activeRow
            End If
        Else
            navType = NavigateType.Prev
            hasNext = activeRow.HasNextSibling(forward, IncludeRowTypes.SpecialRows)
            If hasNext Then
                row = activeRow.GetSibling(SiblingRow.Last, forward, False, IncludeRowTypes.SpecialRows)
            Else
                row = activeRow
            End If
        End If

        Do While Not row Is Nothing AndAlso (row.IsDisabled OrElse Not DirectCast(_grid, ISelectionManager).GetSelectionStrategy(row).CanItemBeNavigatedTo(row, shiftKeyDown, ctlKeyDown)) AndAlso Not row Is activeRow
            row = GetNextRow(navType, row, shiftKeyDown, ctlKeyDown, False, False, False)

        Loop

        Return row
    End Function

    ''' <summary>
    ''' Returns the grid's first visible row or the view style's last row, without the disabled and
    ''' selection-strategy checks used by the other first/last searches. It returns Nothing when
    ''' there is no view style.
    ''' </summary>
    Friend Function GetFirstOrLastRowInGrid(ByVal first As Boolean) As UltraGridRow
        Dim row As UltraGridRow = Nothing

        If first Then
            row = _grid.Rows.GetFirstVisibleRow()
        Else
            Dim viewStyleBase As ViewStyleBase = Me.ViewStyleImpl
            If (viewStyleBase Is Nothing) Then
                Return Nothing
            End If
            row = viewStyleBase.LastRow
        End If

        Return row
    End Function

    ''' <summary>
    ''' Returns the visible row reached from row in the given direction, or Nothing. spanBands lets
    ''' the move enter child rows or return to parent rows. spanParents lets it continue into rows
    ''' under a different parent. Hidden rows are passed over by repeating the step from each hidden
    ''' row reached.
    ''' </summary>
    Friend Function GetRelatedVisibleRow(ByVal row As UltraGridRow, ByVal navType As NavigateType, ByVal spanBands As Boolean, ByVal spanParents As Boolean, ByVal includeNonActivateable As Boolean) As UltraGridRow
        Dim newRow As UltraGridRow = Nothing

        ' Card rows are first resolved by their own collection. If no card lies in that direction
        ' and neither spanning flag is set, the search stops there.
        If row.IsCard Then
            newRow = row.ParentCollection.GetRelatedVisibleCard(row, navType, includeNonActivateable)
            If Not newRow Is Nothing Then
                Return newRow
            End If

            If Not spanParents AndAlso Not spanBands Then
                Return Nothing
            End If
        End If

        Dim viewStyleBase As ViewStyleBase = Me.ViewStyleImpl
        If (viewStyleBase Is Nothing) Then
            Return Nothing
        End If

        ' Above and Below only differ from Prev and Next when the view style has multi-row tiers,
        ' so without tiers they are turned into plain previous/next moves.
        If navType = NavigateType.Above OrElse navType = NavigateType.Below Then
            If Not viewStyleBase.HasMultiRowTiers Then
                If navType = NavigateType.Above Then
                    navType = NavigateType.Prev
                Else
                    navType = NavigateType.Next
                End If
            End If
        End If

        While True

            Select Case navType
                Case NavigateType.Above
                    Dim hasPrev As Boolean = False
                    hasPrev = row.HasPrevSibling(spanBands, False, IncludeRowTypes.SpecialRows)
                    If hasPrev Then
                        newRow = row.GetSibling(SiblingRow.Previous, spanBands, False, IncludeRowTypes.SpecialRows)
                    ElseIf spanParents Then
                        Dim tRow As UltraGridRow = Nothing
                        tRow = row.GetCrossParentSibling(True, spanBands)
                        If Not tRow Is Nothing Then
                            newRow = tRow
                        End If
                    End If
                Case NavigateType.Below
                    Dim hasNext As Boolean = False
                    hasNext = row.HasNextSibling(spanBands, False, IncludeRowTypes.SpecialRows)
                    If hasNext Then
                        newRow = row.GetSibling(SiblingRow.Next, spanBands, False, IncludeRowTypes.SpecialRows)
                    ElseIf spanParents Then
                        Dim tRow As UltraGridRow = Nothing
                        tRow = row.GetCrossParentSibling(False, spanBands)
                        If Not tRow Is Nothing Then
                            newRow = tRow
                        End If
                    End If
                Case NavigateType.Next
                    If spanBands Then
                        ' With both spanning flags, an expanded row goes to its first child before
                        ' its next sibling, giving a depth-first order.
                        If spanParents AndAlso row.IsExpanded Then
                            newRow = row.GetChild(ChildRow.First, Nothing, IncludeRowTypes.SpecialRows)
                        End If
                    End If

                    If newRow Is Nothing Then
                        Dim hasNext As Boolean = False
                        hasNext = row.HasNextSibling(spanBands, False, IncludeRowTypes.SpecialRows)
                        If hasNext Then
                            newRow = row.GetSibling(SiblingRow.Next, spanBands, False, IncludeRowTypes.SpecialRows)
                        ElseIf spanParents Then
                            ' When spanning bands, the last child climbs its ancestors until one
                            ' has a next sibling. For example, the last child of parent P moves to
                            ' P's next sibling Q, or to P's parent's next sibling when Q does not
                            ' exist.
                            If spanBands Then
                                Dim parent As UltraGridRow = row.ParentRow

                                Do While Not parent Is Nothing
                                    newRow = parent.GetSibling(SiblingRow.Next, spanBands, False, IncludeRowTypes.SpecialRows)
                                    If Not newRow Is Nothing Then
                                        Exit Do
                                    End If
                                    parent = parent.ParentRow
                                Loop ' while
                            Else
                                Dim tRow As UltraGridRow = Nothing
                                tRow = row.GetCrossParentSibling(False, spanBands)
                                If Not tRow Is Nothing Then
                                    newRow = tRow
                                End If
                            End If
                        End If
                    End If
                Case NavigateType.Prev
                    Dim hasPrev As Boolean = False
                    hasPrev = row.HasPrevSibling(spanBands, False, IncludeRowTypes.SpecialRows)
                    If hasPrev Then
                        Dim preRow As UltraGridRow = Nothing
                        preRow = row.GetSibling(SiblingRow.Previous, spanBands, False, IncludeRowTypes.SpecialRows)

                        ' When spanning bands, moving back onto an expanded sibling goes to that
                        ' sibling's last descendant, which mirrors the depth-first order of Next.
                        If spanBands AndAlso Not preRow Is Nothing Then
                            If preRow.IsExpanded Then
                                newRow = viewStyleBase.GetLastDescendantRow(preRow)
                            End If

                            If newRow Is Nothing Then
                                newRow = preRow
                            End If
                        Else
                            newRow = preRow
                        End If
                    Else
                        If Not spanBands Then
                            If spanParents Then
                                Dim tRow As UltraGridRow = Nothing
                                tRow = row.GetCrossParentSibling(True, spanBands)
                                If Not tRow Is Nothing Then
                                    newRow = tRow
                                End If
                            End If
                        End If
                    End If

                    ' The first child of a parent moves back to the parent itself when spanning
                    ' bands. For example, Prev from P's first child returns P.
                    If spanBands AndAlso newRow Is Nothing Then
                        newRow = row.ParentRow
                    End If

                Case NavigateType.First
                    newRow = _grid.GetRow(ChildRow.First)
                ' Last means the deepest last descendant of the grid's last row, so that it
                ' matches the row that Next reaches last.
                Case NavigateType.Last
                    Dim lastRow As UltraGridRow = Nothing
                    lastRow = _grid.GetRow(ChildRow.Last)
                    If Not lastRow Is Nothing Then
                        newRow = viewStyleBase.GetLastDescendantRow(lastRow)
                        If newRow Is Nothing Then
                            newRow = lastRow
                        End If
                    End If
            End Select

            ' Keep moving from a hidden row until a visible row is found. Return Nothing
            ' when nothing is found. Navigating to the first or last row continues as
            ' next or previous.
            '
#Region "Infinite Loop"

            If newRow Is Nothing OrElse newRow.HiddenResolved = False Then
                Exit While
            End If

            ' Clearing newRow is needed because several cases assign it only when they find a row.
            ' Without the reset, a hidden row would be found again on every pass and the loop
            ' would never end.
            row = newRow
            newRow = Nothing

            ' Without this switch, First and Last would return the same hidden edge row on every
            ' pass.
            Select Case navType
                Case NavigateType.First
                    navType = NavigateType.Next
                Case NavigateType.Last
                    navType = NavigateType.Prev
            End Select

#End Region
        End While

        Return newRow
    End Function

    ' Deletes the selected rows.
    Friend Sub DeleteSelectedRows(ByVal checkAllowDeleteProp As Boolean)
        DeleteSelectedRows(checkAllowDeleteProp, True)
    End Sub

    ''' <summary>
    ''' Throws NotSupportedException when the layout's grid is not an UltraGrid. It returns without
    ''' doing anything when there is no selection, no selected row, a group-by row first in the
    ''' selection, or, when checkAllowDeleteProp is set, a first row whose band disallows deletion.
    ''' Only the first selected row is examined for these checks.
    ''' </summary>
    Friend Sub DeleteSelectedRows(ByVal checkAllowDeleteProp As Boolean, ByVal displayPrompt As Boolean)
        Dim grid As UltraGrid = TryCast(Me.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_180"))
        End If

        Dim selected As Selected = grid.Selected
        If selected Is Nothing Then Return

        Dim selRows As SelectedRowsCollection = selected.Rows
        If selRows Is Nothing OrElse selRows.Count < 1 Then Return

        ' Don't allow deleting group-by rows.
        If TypeOf selRows(0) Is UltraGridGroupByRow Then Return

        If checkAllowDeleteProp Then
            If selRows(0) Is Nothing OrElse Not selRows(0).Band.AllowDelete Then Return
        End If

        Me.InternalDeleteRowsHelper(selRows, displayPrompt)
    End Sub ' DeleteSelectedRows

    ''' <summary>
    ''' Runs a whole delete: the minimum-rows check, the BeforeRowsDeleted event, an optional Yes/No
    ''' prompt, the deletion of each row, and then clearing the selection, AfterRowsDeleted and
    ''' invalidation. A minimum-rows violation, a cancelled event or any answer other than Yes stops
    ''' it before any row is removed.
    ''' </summary>
    Friend Sub InternalDeleteRowsHelper(ByVal Rows As SelectedRowsCollection, _
                                        ByVal displayPrompt As Boolean)

        If Rows.Count < 1 Then Return

        Dim i As Integer
        Dim grid As UltraGrid = TryCast(Me.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_180"))
        End If

        ' The selected rows collection also contains the child rows of a selected
        ' parent row. Deleting the parent row takes care of its child rows, and the
        ' MinRows constraint is not applicable for the child band. So copy the rows
        ' of the selected rows collection to an array.
        '
        Dim rowArray As UltraGridRow() = New UltraGridRow(Rows.Count - 1) {}
        For i = 0 To Rows.Count - 1
            rowArray(i) = Rows(i)
        Next i

        ' The rows that are to be deleted are passed as an array list to
        ' MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted, which won't consider
        ' child rows of the row we are deleting in the constraint check.
        '
        Dim rowsToDelete As ArrayList = New ArrayList(rowArray.Length)
        ' Null entries are dropped, and the remaining rows are sorted with ListIndexComparer. The
        ' deletion loop below walks this sorted list from its end.
        For i = 0 To rowArray.Length - 1
            If Not rowArray(i) Is Nothing Then rowsToDelete.Add(rowArray(i))
        Next i
        rowsToDelete.Sort(New ListIndexComparer())

        ' The limit comes from the first non-null row's band, so every row is checked against that
        ' one band's MinRows.
        Dim minRowsForBand As Integer = GetMinRowsForBand(rowArray)
        ' A violation is reported through the grid's Error event as a RowDelete data error, and no
        ' row is deleted.
        If MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted(rowsToDelete, minRowsForBand) Then
            Dim errorGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)
            If errorGrid IsNot Nothing Then

                Dim msg As String = SR.GetString("LE_UltraGridLayout_MinRowsViolation", minRowsForBand)
                Dim de As DataErrorInfo = New DataErrorInfo(Nothing, Nothing, _
                    Nothing, Nothing, DataErrorSource.RowDelete, msg)
                Dim args As ErrorEventArgs = New ErrorEventArgs(de)
                errorGrid.FireEvent(GridEventIds.Error, args)
                Return

            End If
        End If
        Dim argsBeforeRowsDeleted As BeforeRowsDeletedEventArgs = New BeforeRowsDeletedEventArgs(rowArray, displayPrompt)
        ' Handlers can cancel the whole delete, or turn the prompt off by clearing
        ' DisplayPromptMsg.
        grid.FireEvent(GridEventIds.BeforeRowsDeleted, argsBeforeRowsDeleted)
        If argsBeforeRowsDeleted.Cancel Then Exit Sub
        If (argsBeforeRowsDeleted.DisplayPromptMsg) Then
            Dim result As System.Windows.Forms.DialogResult
            Dim strMsg As String
            Dim strTitle As String
            ' The count in the message is the selected collection's count, taken before null rows
            ' were dropped.
            If Rows.Count > 1 Then
                strMsg = SR.GetString("DeleteMultipleRowsPrompt", Rows.Count)
                strTitle = SR.GetString("DeleteRowsMessageTitle")
            Else
                strMsg = SR.GetString("DeleteSingleRowPrompt")
                strTitle = SR.GetString("DeleteSingleRowMessageTitle")
            End If
            result = System.Windows.Forms.MessageBox.Show(strMsg, strTitle, _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question _
                )
            If result <> DialogResult.Yes Then Exit Sub
        End If
        ' we use a for loop since we are going in backwards order (removing rows from the end to the beginning)
        For i = rowsToDelete.Count - 1 To 0 Step -1
            Dim aRow As UltraGridRow = CType(rowsToDelete(i), UltraGridRow)

            Try

                ' A failure is reported through InternalHandleDataError and the loop goes on with
                ' the remaining rows, so a partial delete is possible.
                aRow.DeleteHelper()

            Catch ex As Exception
                ' Exceptions are not thrown from within the framework; they are
                ' handled as data errors.
                '
                Dim de As DataErrorInfo = New DataErrorInfo(ex, Nothing, _
                    CType(rowsToDelete(i), UltraGridRow), Nothing, DataErrorSource.RowDelete, _
                    SR.GetString("DataErrorDeleteRowUnableToDelete", ex.Message))
                Dim grid2 As UltraGrid = TryCast(Me.Grid, UltraGrid)
                If grid2 IsNot Nothing Then
                    grid2.InternalHandleDataError(de)
                End If

            End Try
        Next i

        ' These steps run even if some deletions failed. The selection is cleared, listeners are
        ' told the delete has finished, and the visible rows and grid element are marked for
        ' refresh.
        grid.ClearAllSelected()

        grid.FireEvent(GridEventIds.AfterRowsDeleted, Nothing)

        Me.RowScrollRegions.DirtyAllVisibleRows(False)

        DirtyGridElement()

    End Sub ' InternalDeleteRowsHelper

#Region "MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted"

    ' Performs the min rows constraint check. Returns true
    ' just if the total number of rows in a band will fall below the min rows
    ' specification after the deletion. Just because the total number of rows
    ' in a band drop below min rows specification we don't want to say that
    ' the min rows constraint will be violated. That would mean that if we have
    ' a parent row with all its child rows expanded and we are deleting the 
    ' parent row along with any of its child rows, it will be said that the min
    ' rows constraint will be violated even though the delete operation will
    ' delete child rows also.
    ' In the current design, child rows are also within the parent collection so
    ' that's why this method exists.
    '
    Private Function MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted(ByVal rowsToDelete As ArrayList, ByVal minRowsForBand As Integer) As Boolean
        ' Rows are taken in list order and grouped by their top-level rows collection. Each row in
        ' a group raises deleteCount and is checked against the total row count of that
        ' collection. For example, with 5 rows in the collection and MinRows 3, the third deleted
        ' row leaves 2 and the method returns True.
        Dim allParentRows As RowsCollection = Nothing
        Dim currentRow As UltraGridRow = Nothing

        Dim deleteCount As Integer = 0 ' # of rows that will be deleted.
        Dim totalItemsInBand As Integer = 0 ' # of rows that exist in band.
        For i As Integer = 0 To rowsToDelete.Count - 1
            currentRow = TryCast(rowsToDelete(i), UltraGridRow)
            If Not currentRow Is Nothing Then
                If allParentRows Is Nothing Then
                    allParentRows = currentRow.ParentCollection.TopLevelRowsCollection
                    totalItemsInBand = allParentRows.UnSortedActualRows.Count
                End If

                ' A row from a different top-level collection starts a new group. The counters are
                ' reset and i is decremented so that the same row is processed again as the first
                ' row of that group.
                If allParentRows Is currentRow.ParentCollection.TopLevelRowsCollection Then
                    deleteCount += 1
                    Dim rowsLeftInBand As Integer = totalItemsInBand - deleteCount
                    If rowsLeftInBand < minRowsForBand Then
                        Return True
                    End If
                Else
                    allParentRows = Nothing
                    deleteCount = 0
                    i -= 1
                End If
            End If
        Next i

        Return False
    End Function

#End Region ' MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted

#Region "GetMinRowsForBand"

    ''' <summary>
    ''' Returns MinRows of the first non-null row's band, or -1 when there is none. In that case the
    ''' list passed to the constraint check is empty, so the check returns False.
    ''' </summary>
    Private Function GetMinRowsForBand(ByVal rowArray As UltraGridRow()) As Integer
        Dim i As Integer
        For i = 0 To rowArray.Length - 1
            If Not rowArray(i) Is Nothing Then
                Return rowArray(i).Band.MinRows
            End If
        Next i
        Return -1
    End Function

#End Region ' GetMinRowsForBand

    ''' <summary>
    ''' Returns the owning form's client area in grid-relative coordinates. When there is no form,
    ''' or FindForm throws, it falls back to ContainerRect.
    ''' </summary>
    Friend Function GetFormRect() As Rectangle
        Dim bounds As Rectangle
        Dim form As Form = Nothing
        Try
            form = CType(Me.Grid, Control).FindForm()
        Catch
            ' When the control is moved to a different form at runtime
            ' the form could be disposed and we'll get an error on this line.
        End Try

        If form Is Nothing Then
            bounds = Me.ContainerRect
        Else
            bounds = Me.GetExternalWindowRect(form)
        End If

        Return bounds
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no grid or when FindForm throws.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property Form() As Form
        Get
            If Me._grid Is Nothing Then
                Return Nothing
            End If

            Try
                Return CType(Me.Grid, Control).FindForm()
            Catch
                ' When the control is moved to a different form at runtime
                ' the form could be disposed and we'll get an error on this line.
                Return Nothing
            End Try
        End Get
    End Property

    ' Returns the screen rectangle for use for popup boxes:
    ' bounds for expanding multi-line cells and the "..." box for editing.
    Friend Function GetExternalWindowRect(ByVal externalControl As Control) As Rectangle
        Dim gridRect As Rectangle = Rectangle.Empty
        Dim windowRect As Rectangle = Rectangle.Empty

        ' Both rectangles are converted to screen coordinates, and the grid's screen origin is
        ' subtracted from the external one. For example, with the grid at screen (100, 50) and the
        ' form client at (80, 30) and 800 by 600, the result is (-20, -20, 800, 600). With no
        ' external control, the grid's own screen rectangle is returned unshifted.
        gridRect = CType(Me._grid, Control).RectangleToScreen(CType(Me._grid, Control).ClientRectangle)
        If Nothing Is externalControl Then
            Return gridRect
        Else
            windowRect = externalControl.RectangleToScreen(externalControl.ClientRectangle)
            windowRect.X -= gridRect.X
            windowRect.Y -= gridRect.Y
            Return windowRect
        End If
    End Function

    ' The area of the grid's parent relative to the grid. It is the area
    ' available for displaying things like DropDowns, popups, etc.
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property ContainerRect() As Rectangle
        Get
            ' Any exception while measuring the parent falls back to the layout's ClientRect.
            Try

                Return Me.GetExternalWindowRect(CType(Me.Grid, Control).Parent)

            Catch
                Return Me.ClientRect
            End Try
        End Get
    End Property

#End Region ' Internal Methods

#Region "Friend Methods"

    ''' <summary>
    ''' Moves activation to the next visible column scroll region. After the last one, it moves to
    ''' the next visible row scroll region and back to the first column region, like moving through
    ''' the cells of a table. A region is assigned only when it differs from the active one.
    ''' </summary>
    Friend Sub ActivateNextRegion()
        Dim activeColScrollRegion As ColScrollRegion = _grid.ActiveColScrollRegion
        Dim activeRowScrollRegion As RowScrollRegion = _grid.ActiveRowScrollRegion
        If activeColScrollRegion Is Nothing OrElse activeRowScrollRegion Is Nothing OrElse _grid Is Nothing Then
            Return
        End If

        Dim newScrollRegion As ColScrollRegion = _colScrollRegions.GetNextVisibleRegion(activeColScrollRegion, False)
        If newScrollRegion Is Nothing Then
            Dim nextRowScrollRegion As RowScrollRegion = _rowScrollRegions.GetNextVisibleRegion(activeRowScrollRegion, True)
            If Not nextRowScrollRegion Is Nothing AndAlso nextRowScrollRegion IsNot activeRowScrollRegion Then
                _grid.ActiveRowScrollRegion = nextRowScrollRegion
            End If
            ' Passing Nothing asks for the first visible column region, which restarts the column
            ' cycle inside the new row region.
            newScrollRegion = _colScrollRegions.GetNextVisibleRegion(Nothing, False)
        End If

        If Not newScrollRegion Is Nothing AndAlso newScrollRegion IsNot activeColScrollRegion Then
            _grid.ActiveColScrollRegion = newScrollRegion
        End If

    End Sub ' ActivateNextRegion()

    ''' <summary>
    ''' Mirror of ActivateNextRegion: moves to the previous column scroll region, and before the
    ''' first one, to the previous row scroll region and its last column region.
    ''' </summary>
    Friend Sub ActivatePreviousRegion()
        Dim activeColScrollRegion As ColScrollRegion = _grid.ActiveColScrollRegion
        Dim activeRowScrollRegion As RowScrollRegion = _grid.ActiveRowScrollRegion
        If activeColScrollRegion Is Nothing OrElse activeRowScrollRegion Is Nothing OrElse _grid Is Nothing Then
            Return
        End If

        Dim newScrollRegion As ColScrollRegion = _colScrollRegions.GetPreviousVisibleRegion(activeColScrollRegion, False)
        If newScrollRegion Is Nothing Then
            Dim nextRowScrollRegion As RowScrollRegion = _rowScrollRegions.GetPreviousVisibleRegion(activeRowScrollRegion, True)
            If Not nextRowScrollRegion Is Nothing AndAlso nextRowScrollRegion IsNot activeRowScrollRegion Then
                _grid.ActiveRowScrollRegion = nextRowScrollRegion
            End If
            newScrollRegion = _colScrollRegions.GetPreviousVisibleRegion(Nothing, False)
        End If

        If Not newScrollRegion Is Nothing AndAlso newScrollRegion IsNot activeColScrollRegion Then
            _grid.ActiveColScrollRegion = newScrollRegion
        End If

    End Sub ' ActivatePreviousRegion()

#End Region ' Friend Methods

#End Region

#Region "Properties"

    Friend ReadOnly Property GettingFirstCell() As Boolean
        Get
            Return m_gettingFirstCell
        End Get
    End Property

    Friend ReadOnly Property TogglingByKybd() As Boolean
        Get
            Return m_togglingByKybd
        End Get
    End Property

#End Region ' Properties

End Class

#End Region ' UltraGridLayout Class
