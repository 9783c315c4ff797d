' Adapts one column of a row-layout grid band to the shared grid-bag drag interface, so the common
' drag code can move a header or resize a header or cell span. It maps between columns and layout
' items: the column itself for cell span resizes, its header for other drags. It reads each
' column's RowLayoutColumnInfo into GridBagConstraint tables, writes tables back, and finds the UI
' elements under the mouse that make up a draggable item. Writes go through SetResolvedGCs or
' SetSpanGC; on an UltraGrid these raise before and after events, and a handler can cancel, which
' rolls the changes back. The drag type set at construction decides the layout item kind, the
' container element type and which layout manager supplies item dimensions, while Band and Control
' are worked out again from the dragged column on every read.
#Region "using statements"

Imports System.Drawing
Imports Infragistics.Win.Layout

#End Region ' using statements

''' <summary>
''' Each instance serves the drag of a single column; its state is the column, the drag type, and a
''' snapshot that exists only while SetSpanGC runs.
''' </summary>
Public Class GridBagLayoutDragManager
    Implements Infragistics.Win.Layout.IGridBagLayoutDragManager


#Region "Nested Types"
    ''' <summary>
    ''' Kinds of drag. Every check in this class compares against CellSpanResize only, so
    ''' HeaderReposition and HeaderSpanResize take the same paths here.
    ''' </summary>
    Public Enum GridBagLayoutDragType As Integer
        HeaderReposition
        HeaderSpanResize
        CellSpanResize
    End Enum
    ''' <summary>
    ''' Read-only record of the row, column and group-by flag for a dragged element; the values are
    ''' fixed in the constructor.
    ''' </summary>
    Friend Class DragElementContext
        Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn, ByVal isGroupByButton As Boolean)
            Me.m_row = row
            Me.m_column = column
            Me.m_isGroupByButton = isGroupByButton
        End Sub
        Private m_row As UltraGridRow = Nothing
        ReadOnly Friend Property Row() As UltraGridRow
            Get
                Return Me.m_row
            End Get
        End Property
        Private m_column As UltraGridColumn = Nothing
        ReadOnly Friend Property Column() As UltraGridColumn
            Get
                Return Me.m_column
            End Get
        End Property
        Private m_isGroupByButton As Boolean = False
        Friend ReadOnly Property IsGroupByButton() As Boolean
            Get
                Return Me.m_isGroupByButton
            End Get
        End Property
    End Class

#End Region ' Nested Types


#Region "Private Vars"

    ''' <summary>
    ''' Set once at construction. It chooses columns as layout items for cell span resizes and
    ''' column headers for the other kinds.
    ''' </summary>
    Private dragType As GridBagLayoutDragType
    ''' <summary>
    ''' Never Nothing after construction; Band, Control and every layout item lookup start from it.
    ''' </summary>
    Private columnBeingDragged As UltraGridColumn = Nothing
    Friend isGroupByButtonBeingDragged As Boolean = False
    ''' <summary>
    ''' Snapshot keyed by column, filled by CacheRowLayoutInfo during SetSpanGC so a cancelled
    ''' BeforeRowLayoutItemResized can roll every column back; set to Nothing once that event has
    ''' been handled.
    ''' </summary>
    Private cachedRowLayoutInfo As Hashtable = Nothing

#End Region ' Private Vars


#Region "Constructors"

    ''' <summary>
    ''' Defaults to a header reposition drag.
    ''' </summary>
    Public Sub New(ByVal columnBeingDragged As UltraGridColumn)
        Me.New(columnBeingDragged, GridBagLayoutDragType.HeaderReposition)
    End Sub

    ''' <summary>
    ''' Rejects a null column at once, because Band, Control and all item lookups dereference it.
    ''' </summary>
    Public Sub New(ByVal columnBeingDragged As UltraGridColumn, ByVal dragType As GridBagLayoutDragType)
        If columnBeingDragged Is Nothing Then
            Throw New ArgumentNullException("columnBeingDragged")
        End If

        Me.columnBeingDragged = columnBeingDragged
        Me.dragType = dragType
    End Sub

#End Region ' Constructors


#Region "IGridBagLayoutDragManager Implementation"

    ''' <summary>
    ''' The grid that owns the dragged column's band, or Nothing when the band or its layout is
    ''' missing.
    ''' </summary>
    Private ReadOnly Property IGridBagLayoutDragManager_Control() As UltraControlBase Implements IGridBagLayoutDragManager.Control
        Get
            Return Me.Control
        End Get
    End Property

    ''' <summary>
    ''' The band is the context: IsPointInValidLayoutArea accepts a container element only if it
    ''' carries this band, so areas of other bands are rejected.
    ''' </summary>
    Private Function GetContainerElementContext() As Object Implements IGridBagLayoutDragManager.GetContainerElementContext
        Return Me.Band
    End Function

    ''' <summary>
    ''' Delegates to the shared helper with this drag's column and type.
    ''' </summary>
    Private Function GetContainerElementType() As System.Type Implements IGridBagLayoutDragManager.GetContainerElementType
        Return GridBagLayoutDragManager.GetContainerElementType(Me.columnBeingDragged, Me.dragType)
    End Function

    ''' <summary>
    ''' The point is taken in control coordinates and hit-tested by GetDragElements(Point).
    ''' </summary>
    Private Function GetLayoutItemElementsFromPoint(ByVal point As System.Drawing.Point) As Infragistics.Win.UIElement() Implements IGridBagLayoutDragManager.GetLayoutItemElementsFromPoint
        Return Me.GetDragElements(point)
    End Function

    ''' <summary>
    ''' Turns a header or cell element into its column and then into the layout item for this drag
    ''' type, so a cell hit during a header drag still maps to the header item. Other element kinds,
    ''' or a header whose context is not a ColumnHeader, give Nothing.
    ''' </summary>
    Private Function GetLayoutItemFromElement(ByVal element As Infragistics.Win.UIElement) As Infragistics.Win.Layout.ILayoutItem Implements IGridBagLayoutDragManager.GetLayoutItemFromElement
        Dim column As UltraGridColumn = Nothing

        Dim headerElement As Infragistics.Win.UltraWinGrid.HeaderUIElement = TryCast(element, HeaderUIElement)
        If Not headerElement Is Nothing Then
            Dim header As ColumnHeader = TryCast(headerElement.GetContext(), ColumnHeader)

            If Not header Is Nothing Then
                column = header.GetColumn()
            End If
        Else
            Dim cellElement As CellUIElementBase = TryCast(element, CellUIElementBase)

            If Not cellElement Is Nothing Then
                ' A cell reaches its column through a typed context lookup.
                column = TryCast(cellElement.GetContext(GetType(UltraGridColumn)), UltraGridColumn)
            End If
        End If

        If column Is Nothing Then
            Return Nothing
        End If

        Return Me.GetLayoutItem(column)
    End Function

    ''' <summary>
    ''' Recomputed on each read through GetLayoutItem, so it is the column for cell span resizes and
    ''' its header otherwise.
    ''' </summary>
    Private ReadOnly Property IGridBagLayoutDragManager_ItemBeingDragged() As Infragistics.Win.Layout.ILayoutItem Implements IGridBagLayoutDragManager.ItemBeingDragged
        Get
            Return Me.GetLayoutItem(Me.columnBeingDragged)
        End Get
    End Property

    ''' <summary>
    ''' Builds a map from layout item to a new GridBagConstraint made from each visible column's
    ''' resolved origin and span. Nothing reaches the columns until SetResolvedGCs or SetSpanGC
    ''' writes a table back. Returns Nothing when the dragged column has no band.
    ''' </summary>
    Private Function GetResolvedGCs() As System.Collections.Hashtable Implements IGridBagLayoutDragManager.GetResolvedGCs
        If Me.Band Is Nothing Then
            Return Nothing
        End If

        Dim layoutItem As Object = Nothing
        Dim rowLayoutColumnInfo As RowLayoutColumnInfo = Nothing
        Dim columns As UltraGridColumn() = Me.GetVisibleColumns()
        ' Sized for the visible columns; the dragged column may add one more entry below.
        Dim table As New System.Collections.Hashtable(columns.Length, 1.0F)
        Dim i As Integer

        For i = 0 To columns.Length - 1
            Dim column As UltraGridColumn = columns(i)
            layoutItem = Me.GetLayoutItem(column)
            rowLayoutColumnInfo = column.RowLayoutColumnInfo
            ' Resolved values are copied here, not the raw OriginX and SpanX properties that
            ' SetConstraintsOfDragItem writes and GetDragItemSpans reads.
            table(layoutItem) = New Infragistics.Win.Layout.GridBagConstraint(rowLayoutColumnInfo.OriginXResolved, rowLayoutColumnInfo.OriginYResolved, rowLayoutColumnInfo.SpanXResolved, rowLayoutColumnInfo.SpanYResolved)
        Next

        layoutItem = Me.GetLayoutItem(Me.columnBeingDragged)
        ' If the column being dragged is moving out of the visible area, it won't
        ' be in the list of visible columns, so we have to add it separately
        If Not table.ContainsKey(layoutItem) Then
            rowLayoutColumnInfo = Me.columnBeingDragged.RowLayoutColumnInfo
            table(layoutItem) = New Infragistics.Win.Layout.GridBagConstraint(rowLayoutColumnInfo.OriginXResolved, rowLayoutColumnInfo.OriginYResolved, rowLayoutColumnInfo.SpanXResolved, rowLayoutColumnInfo.SpanYResolved)
        End If

        Return table
    End Function

    ''' <summary>
    ''' Applies the constraints proposed by the drag. The dragged column's entry is written first,
    ''' before BeforeColPosChanged fires, so handlers see its new position. If a handler cancels,
    ''' the column is restored and the rest of the table is never applied. When the control is not
    ''' an UltraGrid no events fire and the whole table is applied.
    ''' </summary>
    Private Sub SetResolvedGCs(ByVal hash As System.Collections.Hashtable) Implements IGridBagLayoutDragManager.SetResolvedGCs
        Dim grid As UltraGrid = TryCast(Me.Control, UltraGrid)
        Dim headerInfo As RowLayoutColumnInfo = Nothing
        Dim layoutItem As Infragistics.Win.Layout.ILayoutItem = Nothing
        Dim gc As Infragistics.Win.Layout.GridBagConstraint = Nothing
        Dim headersMoved As BeforeColPosChangedEventArgs = Nothing
        Dim headersMovedEventArgs As AfterColPosChangedEventArgs = Nothing

        If Not Me.columnBeingDragged Is Nothing AndAlso Not grid Is Nothing Then
            ' Copy of the current info, kept so it can be restored on cancel.
            headerInfo = New RowLayoutColumnInfo(Me.columnBeingDragged)
            headerInfo.InitializeFrom(Me.columnBeingDragged.RowLayoutColumnInfo)
            layoutItem = Me.GetLayoutItem(Me.columnBeingDragged)
            ' The table must hold an entry for the dragged item; GetResolvedGCs ensures this by
            ' adding it even when the column is hidden.
            gc = DirectCast(hash(layoutItem), Infragistics.Win.Layout.GridBagConstraint)
            Me.columnBeingDragged.RowLayoutColumnInfo.Initialize(gc.OriginX, gc.OriginY, gc.SpanX, gc.SpanY)

            ' The event carries only the dragged column's header, although applying the table may
            ' move other columns too.
            headersMoved = New BeforeColPosChangedEventArgs(PosChanged.Moved, New ColumnHeader() {Me.columnBeingDragged.Header})
            grid.FireBeforeColPosChanged(headersMoved)

            ' Restoring from the copy undoes the early write; other columns were never touched, so
            ' nothing else needs undoing.
            If headersMoved.Cancel Then
                Me.columnBeingDragged.RowLayoutColumnInfo.InitializeFrom(headerInfo)
                Return
            End If

        End If

        ' set the new constraints
        Me.SetResolvedGCsInternal(hash)

        If Not Me.columnBeingDragged Is Nothing AndAlso Not grid Is Nothing Then
            headersMovedEventArgs = New AfterColPosChangedEventArgs(PosChanged.Moved, New ColumnHeader() {Me.columnBeingDragged.Header})
            grid.FireAfterColPosChanged(headersMovedEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Like GetVisibleColumns but returns layout items in band column order. The dragged column is
    ''' always included, even when hidden from the layout.
    ''' </summary>
    Private Function GetVisibleLayoutItems() As Infragistics.Win.Layout.ILayoutItem() Implements IGridBagLayoutDragManager.GetVisibleLayoutItems
        ' get an array of all the visible columns
        Dim al As New ArrayList(Me.Band.Columns.Count)
        Dim column As UltraGridColumn
        Dim i As Integer

        For i = 0 To Me.Band.Columns.Count - 1

            column = Me.Band.Columns(i)

            ' only add the columns that are visible in the layout, plus the
            ' column being dragged.
            If column Is Me.columnBeingDragged OrElse column.IsVisibleInLayout Then
                al.Add(Me.GetLayoutItem(column))
            End If
        Next

        Return DirectCast(al.ToArray(GetType(ILayoutItem)), ILayoutItem())
    End Function

    ''' <summary>
    ''' Reports the raw SpanX and SpanY, not the resolved spans that GetResolvedGCs copies.
    ''' </summary>
    Private Sub GetDragItemSpans(ByRef spanX As Integer, ByRef spanY As Integer) Implements IGridBagLayoutDragManager.GetDragItemSpans

        Debug.Assert(Not columnBeingDragged Is Nothing)

        Dim rowLayoutColumnInfo As RowLayoutColumnInfo = Me.GetDragItemRowLayoutColumnInfo()

        spanX = rowLayoutColumnInfo.SpanX
        spanY = rowLayoutColumnInfo.SpanY
    End Sub


    ''' <summary>
    ''' The layoutContainer is passed on, but containerContext is ignored and Nothing is passed to
    ''' the layout manager instead.
    ''' </summary>
    Private Function GetLayoutItemDimensions(ByVal layoutContainer As Infragistics.Win.Layout.ILayoutContainer, ByVal containerContext As Object) As Infragistics.Win.Layout.GridBagLayoutItemDimensionsCollection Implements IGridBagLayoutDragManager.GetLayoutItemDimensions

        ' Get the GridBagLayoutManager
        Dim layoutManager As GridBagLayoutManager = Nothing

        ' if the column headers are on a separate layout area, then get the 
        ' GridBagLayoutManager from the Band's HeaderLayoutManager. if column
        ' header's and cells are to be in the same layout area, or a cell span
        ' is being resized, then use the cell area layout manager.
        If Not Me.Band Is Nothing Then

            ' Header drags in a separate header area use the band's header layout manager. Cell
            ' span resizes and combined layouts use the cell area manager.
            If Me.AreColumnHeadersInSeparateArea AndAlso Me.dragType <> GridBagLayoutDragType.CellSpanResize Then
                layoutManager = TryCast(Me.Band.HeaderLayoutManager, Infragistics.Win.Layout.GridBagLayoutManager)
            Else
                layoutManager = Me.CellAreaLayoutManager
            End If
        Else
            Return Nothing
        End If

        Return layoutManager.GetLayoutItemDimensions(layoutContainer, Nothing)
    End Function

    ''' <summary>
    ''' Maps a container element to the rectangle the row layout fills inside it. Row cell areas and
    ''' band header areas compute that rectangle themselves; the card label area uses its full
    ''' bounds.
    ''' </summary>
    Private Function GetLayoutContainerRect(ByVal layoutContainerElement As Infragistics.Win.UIElement) As Rectangle Implements IGridBagLayoutDragManager.GetLayoutContainerRect
        If TypeOf layoutContainerElement Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement Then
            Return DirectCast(layoutContainerElement, Infragistics.Win.UltraWinGrid.RowCellAreaUIElement).GetRowLayoutAreaRect()
        End If

        If TypeOf layoutContainerElement Is Infragistics.Win.UltraWinGrid.BandHeadersUIElement Then
            Return DirectCast(layoutContainerElement, Infragistics.Win.UltraWinGrid.BandHeadersUIElement).GetRowLayoutAreaRect()
        End If

        ' The card label area also acts as a header area.
        If TypeOf layoutContainerElement Is Infragistics.Win.UltraWinGrid.CardLabelAreaUIElement Then
            Return layoutContainerElement.Rect
        End If

        ' Return an empty rect when the correct element cannot be determined.
        Return Rectangle.Empty
    End Function

    ''' <summary>
    ''' When headers and cells share one layout area, each item on screen includes its partner, so
    ''' the partner's size is added along the label's axis and the other axis takes the larger.
    ''' Example: a 100x20 cell with a 60x24 Left label gives 160x24, and with Top gives 100x44. Any
    ''' other label position leaves the size unchanged.
    ''' </summary>
    Private Function GetPreferredSize(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem) As System.Drawing.Size Implements IGridBagLayoutDragManager.GetPreferredSize
        Dim preferredSize As Size = layoutItem.PreferredSize

        ' if the cells and column headers are in the same layout area, then
        ' add the size of the other part of the column to the layout item.
        If Not Me.AreColumnHeadersInSeparateArea Then
            Dim column As UltraGridColumn = Me.GetColumn(layoutItem)
            Dim labelPos As LabelPosition = column.RowLayoutColumnInfo.LabelPositionResolved
            ' For a column item the partner is its header; for a header item it is the column.
            Dim labelSize As Size = If(TypeOf layoutItem Is UltraGridColumn, DirectCast(column.Header, ILayoutItem).PreferredSize, DirectCast(column, ILayoutItem).PreferredSize)

            If LabelPosition.Left = labelPos OrElse LabelPosition.Right = labelPos Then
                preferredSize.Width += labelSize.Width
                preferredSize.Height = Math.Max(preferredSize.Height, labelSize.Height)
            ElseIf LabelPosition.Top = labelPos OrElse LabelPosition.Bottom = labelPos Then
                preferredSize.Height += labelSize.Height
                preferredSize.Width = Math.Max(preferredSize.Width, labelSize.Width)
            End If
        End If

        Return preferredSize
    End Function

    ''' <summary>
    ''' Writes the raw origin and span of the drag item directly, with no events and no overlap
    ''' handling; returns without change when the item maps to no RowLayoutColumnInfo.
    ''' </summary>
    Private Sub SetConstraintsOfDragItem(ByVal newConstraint As Infragistics.Win.Layout.GridBagConstraint) Implements IGridBagLayoutDragManager.SetConstraintsOfDragItem

        Dim rowLayoutColumnInfo As RowLayoutColumnInfo = Me.GetDragItemRowLayoutColumnInfo()

        If rowLayoutColumnInfo Is Nothing Then
            Return
        End If

        rowLayoutColumnInfo.OriginX = newConstraint.OriginX
        rowLayoutColumnInfo.OriginY = newConstraint.OriginY
        rowLayoutColumnInfo.SpanX = newConstraint.SpanX
        rowLayoutColumnInfo.SpanY = newConstraint.SpanY

    End Sub

    ' The preferredLabelWidth, preferredLabelHeight, preferredCellWidth and
    ' preferredCellHeight params allow changing both the span and the preferred size.
    ' The method acts on the passed in item being dragged.
    Private Function SetSpanGC(ByVal itemBeingDragged As ILayoutItem, _
                              ByVal spanX As Integer, _
                              ByVal spanY As Integer, _
                              ByVal labelSpanX As Integer, _
                              ByVal labelSpanY As Integer, _
                              ByVal preferredLabelWidth As Integer, _
                              ByVal preferredLabelHeight As Integer, _
                              ByVal preferredCellWidth As Integer, _
                              ByVal preferredCellHeight As Integer) As Boolean Implements IGridBagLayoutDragManager.SetSpanGC

        ' All changes below are made to this copied constraint table and written back in one step
        ' near the end.
        Dim allLayoutItems As ILayoutItem() = DirectCast(Me, IGridBagLayoutDragManager).GetVisibleLayoutItems()
        Dim resolvedGCs As Hashtable = DirectCast(Me, IGridBagLayoutDragManager).GetResolvedGCs()
        Dim dragGC As Infragistics.Win.Layout.GridBagConstraint = CType(resolvedGCs(itemBeingDragged), Infragistics.Win.Layout.GridBagConstraint)

        Dim layoutItem As ILayoutItem = itemBeingDragged

        Dim rowLayoutColumnInfo As RowLayoutColumnInfo = Me.GetRowLayoutColumnInfo(layoutItem)

        ' Snapshot of every column, taken before any change, so a cancel can roll back everything,
        ' including the LabelSpan and preferred sizes set below.
        Me.CacheRowLayoutInfo()

        Dim xSpanChange As Boolean = False

        ' Cache the old span values and figure out which one changed if multiple changed.
        '
        Dim oldSpanX As Integer = dragGC.SpanX
        Dim oldSpanY As Integer = dragGC.SpanY
        Dim oldLabelSpan As Integer = rowLayoutColumnInfo.LabelSpan

        ' Cache the current preferred size.
        ' ------------------------------------------------------------------------------
        Dim preferredSize As Size = Size.Empty
        ' Current resolved size of the item, sent to the event as the old size and used as a
        ' fallback for the new size.
        If TypeOf layoutItem Is UltraGridColumn Then
            preferredSize = DirectCast(layoutItem, UltraGridColumn).CellSizeResolved
        ElseIf TypeOf layoutItem Is HeaderBase Then
            preferredSize = DirectCast(layoutItem, HeaderBase).SizeResolved
        End If
        ' ------------------------------------------------------------------------------
        If labelSpanX > 0 Then
            dragGC.SpanX = dragGC.SpanX + (labelSpanX - rowLayoutColumnInfo.LabelSpan)
            rowLayoutColumnInfo.LabelSpan = labelSpanX

            xSpanChange = True

        ElseIf labelSpanY > 0 Then
            dragGC.SpanY = dragGC.SpanY + (labelSpanY - rowLayoutColumnInfo.LabelSpan)
            rowLayoutColumnInfo.LabelSpan = labelSpanY
        ElseIf spanX > 0 Then

            dragGC.SpanX = spanX

            xSpanChange = True

        ElseIf spanY > 0 Then

            dragGC.SpanY = spanY
        End If

        ' If the span or the label span didn't change, then return false indicating
        ' that no span change occured.
        '
        ' ------------------------------------------------------------------------------
        If oldSpanX = dragGC.SpanX AndAlso oldSpanY = dragGC.SpanY AndAlso oldLabelSpan = rowLayoutColumnInfo.LabelSpan Then
            ' Returning here also leaves the passed preferred sizes unapplied and fires no events.
            Return False
        End If
        ' ------------------------------------------------------------------------------

        ' Update the preferred sizes that were passed in.
        ' ------------------------------------------------------------------------------
        If preferredLabelWidth >= 0 Then
            rowLayoutColumnInfo.PreferredLabelSize = New Size(preferredLabelWidth, rowLayoutColumnInfo.PreferredLabelSize.Height)
        End If
        If preferredLabelHeight >= 0 Then
            rowLayoutColumnInfo.PreferredLabelSize = New Size(rowLayoutColumnInfo.PreferredLabelSize.Width, preferredLabelHeight)
        End If
        If preferredCellWidth >= 0 Then
            rowLayoutColumnInfo.PreferredCellSize = New Size(preferredCellWidth, rowLayoutColumnInfo.PreferredCellSize.Height)
        End If
        If preferredCellHeight >= 0 Then
            rowLayoutColumnInfo.PreferredCellSize = New Size(rowLayoutColumnInfo.PreferredCellSize.Width, preferredCellHeight)
        End If
        ' ------------------------------------------------------------------------------

        ' Use the drag strategy to make sure the item doesn't overlap others.
        ' ----------------------------------------------------------------------------------
        Dim dragStrategy As GridBagLayoutDragStrategy = Me.GetGridBagLayoutDragStrategy()
        If Not dragStrategy Is Nothing Then
            ' Overlap resolution and packing work only on the copied table; columns stay untouched
            ' until SetResolvedGCsInternal. With no strategy available, the raw span change is
            ' written as is.
            dragStrategy.EnsureItemDoesntOverlap(itemBeingDragged, allLayoutItems, resolvedGCs, True, True, Not xSpanChange)
            dragStrategy.PackLayout(resolvedGCs)
        End If
        ' ----------------------------------------------------------------------------------

        Dim grid As UltraGrid = TryCast(Me.Control, UltraGrid)
        Dim resizeType As RowLayoutItemResizeType = RowLayoutItemResizeType.SizeChange

        If Not grid Is Nothing Then
            ' Make up a size based on the resolved GCs.
            '
            ' ----------------------------------------------------------------------------------
            Dim preferredItemSize As Size = If(Me.dragType = GridBagLayoutDragType.CellSpanResize, rowLayoutColumnInfo.PreferredCellSize, rowLayoutColumnInfo.PreferredLabelSize)
            Dim labelsSize As Size = New Size(If(preferredItemSize.Width <> 0, preferredItemSize.Width, preferredSize.Width), If(preferredItemSize.Height <> 0, preferredItemSize.Height, preferredSize.Height))
            ' ----------------------------------------------------------------------------------
            Dim oldSpan As Integer
            Dim newSpan As Integer

            ' The event reports one axis: an X change wins over a Y change, and a pure label span
            ' change is reported as SpanYChange, with the old and new label spans as its values.
            If oldSpanX <> dragGC.SpanX Then
                resizeType = RowLayoutItemResizeType.SpanXChange
                oldSpan = oldSpanX
                newSpan = dragGC.SpanX
            ElseIf oldSpanY <> dragGC.SpanY Then
                resizeType = RowLayoutItemResizeType.SpanYChange
                oldSpan = oldSpanY
                newSpan = dragGC.SpanY
            Else
                resizeType = RowLayoutItemResizeType.SpanYChange
                oldSpan = oldLabelSpan
                newSpan = rowLayoutColumnInfo.LabelSpan
            End If

            Dim origNewSpan As Integer = newSpan
            Dim beforeRowLayoutColumnSpanResizeArgs As BeforeRowLayoutItemResizedEventArgs = New BeforeRowLayoutItemResizedEventArgs(itemBeingDragged, preferredSize, labelsSize, resizeType, oldSpan, newSpan)

            ' Handlers may cancel the resize or change NewSpan.
            grid.FireEvent(GridEventIds.BeforeRowLayoutItemResized, beforeRowLayoutColumnSpanResizeArgs)

            Try
                If beforeRowLayoutColumnSpanResizeArgs.Cancel Then
                    ' Restore all the column's row layout info.
                    '
                    Me.RestoreRowLayoutInfo()

                    Return False
                End If
            Finally
                Me.cachedRowLayoutInfo = Nothing
            End Try

            ' If the new span was changed in the event, then adjust the span.
            If beforeRowLayoutColumnSpanResizeArgs.NewSpan <> origNewSpan Then
                Select Case resizeType
                    Case RowLayoutItemResizeType.SpanXChange
                        dragGC.SpanX = beforeRowLayoutColumnSpanResizeArgs.NewSpan
                    Case RowLayoutItemResizeType.SpanYChange
                        dragGC.SpanY = beforeRowLayoutColumnSpanResizeArgs.NewSpan
                    Case RowLayoutItemResizeType.LabelSpanChange
                        rowLayoutColumnInfo.LabelSpan = beforeRowLayoutColumnSpanResizeArgs.NewSpan
                End Select

                If Not dragStrategy Is Nothing Then
                    dragStrategy.EnsureItemDoesntOverlap(itemBeingDragged, allLayoutItems, resolvedGCs, True, True, Not xSpanChange)
                    dragStrategy.PackLayout(resolvedGCs)
                End If
            End If
        End If

        ' Set the gc's before the AfterRowLayoutItemResized event is fired so the
        ' layout is already rearranged when the event fires.
        '
        Me.SetResolvedGCsInternal(resolvedGCs)

        If Not grid Is Nothing Then
            Dim afterRowLayoutColumnSpanResizedArgs As New AfterRowLayoutItemResizedEventArgs(itemBeingDragged, resizeType)
            grid.FireEvent(GridEventIds.AfterRowLayoutItemResized, afterRowLayoutColumnSpanResizedArgs)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Moving permission is set per band, so every column of a band resolves to the same value.
    ''' </summary>
    Private Function GetAllowMovingResolved(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem) As Infragistics.Win.Layout.GridBagLayoutAllowMoving Implements IGridBagLayoutDragManager.GetAllowMovingResolved
        Dim column As UltraGridColumn = Me.GetColumn(layoutItem)

        ' if the column is null, or not attached to a band (this can happen in the 
        ' 'group by' area) disallow moving
        If column Is Nothing OrElse column.Band Is Nothing Then
            Return GridBagLayoutAllowMoving.None
        End If

        Return column.Band.AllowRowLayoutColMovingResolved
    End Function

    ''' <summary>
    ''' Cell items and header items read separate band settings.
    ''' </summary>
    Private Function GetAllowSpanSizingResolved(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem) As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing Implements IGridBagLayoutDragManager.GetAllowSpanSizingResolved
        Dim column As UltraGridColumn = Me.GetColumn(layoutItem)

        ' if the column is null, or not attached to a band (this can happen in the 
        ' 'group by' area) disallow span sizing
        If column Is Nothing OrElse column.Band Is Nothing Then
            Return GridBagLayoutAllowSpanSizing.None
        End If

        ' if the layout item is a cell check the AllowRowLayoutCellSpanSizing
        ' otherwise use AllowRowLayoutLabelSpanSizing
        If TypeOf layoutItem Is UltraGridColumn Then
            Return column.Band.AllowRowLayoutCellSpanSizingResolved
        Else
            Return column.Band.AllowRowLayoutLabelSpanSizingResolved
        End If
    End Function

#End Region ' IGridBagLayoutDragManager Implementation


#Region "Methods and Properties"

    ''' <summary>
    ''' Converts the current screen mouse position into client coordinates of the grid control.
    ''' </summary>
    Private Function GetMousePointInGridCoords() As System.Drawing.Point
        Dim gridControl As System.Windows.Forms.Control = DirectCast(Me, IGridBagLayoutDragManager).Control
        Dim pointInGridCoords As Point = gridControl.PointToClient(System.Windows.Forms.Control.MousePosition)

        Return pointInGridCoords
    End Function

    Friend ReadOnly Property AreColumnHeadersInSeparateArea() As Boolean
        Get
            Return GridBagLayoutDragManager.GetAreColumnHeadersInSeparateArea(Me.columnBeingDragged)
        End Get
    End Property

    ''' <summary>
    ''' Gives the offset from the mouse to the top-left of the union of the elements' rectangles, so
    ''' a drag image can keep its grab point. Example: elements starting at (40,10) with the mouse
    ''' at (55,18) give (-15,-8). Nothing or an empty array gives (0,0).
    ''' </summary>
    Friend Function GetMouseOffSet(ByVal dragElements As UIElement()) As System.Drawing.Point
        Dim mousePoint As Point = GetMousePointInGridCoords()

        If dragElements Is Nothing OrElse dragElements.Length = 0 Then
            Return New Point(0, 0)
        End If

        Dim rect As Rectangle = dragElements(0).Rect
        Dim i As Integer
        For i = 1 To dragElements.Length - 1
            rect = Rectangle.Union(rect, dragElements(i).Rect)
        Next

        Dim rectLoc As Point = New Point(rect.X, rect.Y)
        Dim offSet As Point = New Point(rectLoc.X - mousePoint.X, rectLoc.Y - mousePoint.Y)

        Return offSet
    End Function

    ' Returns the elements of the specified column, or its group-by button.
    Friend Function GetDragElements(ByVal column As UltraGridColumn, ByVal isGroupByButton As Boolean) As UIElement()
        ' The search runs in the display grid returned by ControlForGridDisplay, not in Control
        ' itself.
        Dim grid As UltraGridBase = TryCast(DirectCast(Me, IGridBagLayoutDragManager).Control, UltraGridBase)
        Dim displayGrid As UltraGrid = TryCast(grid.ControlForGridDisplay, UltraGrid)
        Dim parentUIElement As UIElement = displayGrid.DisplayLayout.UIElement

        If isGroupByButton Then
            ' A group-by button is matched by its header context and returned on its own.
            Dim groupByButton As UIElement = parentUIElement.GetDescendant(GetType(GroupByButtonUIElement), column.Header)

            If groupByButton Is Nothing Then
                Return Nothing
            End If

            Return New UIElement() {groupByButton}
        End If

        ' The container is taken from the element under the mouse first, so that when several rows
        ' show the column, the header and cell come from the row being pointed at. If nothing is
        ' under the mouse, the first matching container is used; if no container is found, the
        ' search covers the whole layout.
        Dim mousePoint As Point = Me.Control.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim containerElementType As System.Type = GridBagLayoutDragManager.GetContainerElementType(column, Me.dragType)
        Dim elementAtPoint As UIElement = parentUIElement.ElementFromPoint(mousePoint)
        Dim containerElement As UIElement = Nothing

        If Not elementAtPoint Is Nothing Then
            containerElement = elementAtPoint.GetAncestor(containerElementType)
        Else
            containerElement = parentUIElement.GetDescendant(containerElementType)
        End If

        Dim searchElement As UIElement = Nothing

        If Not containerElement Is Nothing Then
            searchElement = containerElement
        Else
            searchElement = parentUIElement
        End If

        If Not searchElement Is Nothing Then
            Dim headerElement As UIElement = searchElement.GetDescendant(GetType(HeaderUIElement), column.Header)

            If Not headerElement Is Nothing Then
                ' if the column headers are in a seperate layout, then
                ' only return the column header element
                If GridBagLayoutDragManager.GetAreColumnHeadersInSeparateArea(column) Then
                    Return New UIElement() {headerElement}
                End If

                ' In a combined layout both header and cell must be found under the same element,
                ' or Nothing is returned.
                Dim cellElement As UIElement = searchElement.GetDescendant(GetType(CellUIElementBase), column)

                If Not cellElement Is Nothing Then
                    Return New UIElement() {headerElement, cellElement}
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Hit-tests the point and returns what a drag starting there would carry: a group-by button
    ''' alone, a header alone when headers have their own area, or the header and cell of one column
    ''' from the same layout container. Any missing piece gives Nothing.
    ''' </summary>
    Friend Function GetDragElements(ByVal pointInControlCoords As System.Drawing.Point) As UIElement()
        Dim grid As UltraGridBase = TryCast(DirectCast(Me, IGridBagLayoutDragManager).Control, UltraGridBase)
        Dim displayGrid As UltraGrid = TryCast(grid.ControlForGridDisplay, UltraGrid)
        Dim parentUIElement As UIElement = displayGrid.DisplayLayout.UIElement
        Dim element As UIElement = parentUIElement.ElementFromPoint(pointInControlCoords)

        If element Is Nothing Then
            Return Nothing
        End If

        ' if dragging off of a groupby button
        Dim groupByButton As GroupByButtonUIElement = TryCast(element.GetAncestor(GetType(GroupByButtonUIElement)), GroupByButtonUIElement)

        If Not groupByButton Is Nothing Then
            Return New UIElement() {groupByButton}
        End If

        Dim headerElement As UIElement = Nothing
        ' Consider the fact the column header might have been put on a separate layout
        '
        If Me.AreColumnHeadersInSeparateArea Then
            headerElement = element.GetAncestor(GetType(HeaderUIElement))

            If headerElement Is Nothing Then
                Return Nothing
            End If

            ' if the column headers are in a seperate layout, then
            ' only return the column header elements
            Return New UIElement() {headerElement}
        End If

        headerElement = element.GetAncestor(GetType(HeaderUIElement))
        Dim cellElement As UIElement = element.GetAncestor(GetType(CellUIElementBase))

        If headerElement Is Nothing AndAlso cellElement Is Nothing Then
            Return Nothing
        End If

        ' The partner element is searched only inside the row layout container that holds the hit
        ' element, so both elements come from the same row.
        Dim layoutElement As UIElement = GetLayoutContainingElement(element)

        If layoutElement Is Nothing Then
            Return Nothing
        End If

        If Not headerElement Is Nothing Then
            ' Starting from a header, the cell is found by its column; starting from a cell, the
            ' header is found through the cell's column header.
            Dim header As ColumnHeader = TryCast(headerElement.GetContext(GetType(ColumnHeader)), ColumnHeader)

            If header Is Nothing OrElse header.Column Is Nothing Then
                Return Nothing
            End If

            cellElement = layoutElement.GetDescendant(GetType(CellUIElementBase), header.Column)

            If cellElement Is Nothing Then
                Return Nothing
            End If
        Else
            Dim cell As UltraGridCell = TryCast(cellElement.GetContext(GetType(UltraGridCell)), UltraGridCell)

            If cell Is Nothing OrElse cell.Column Is Nothing OrElse cell.Column.Header Is Nothing Then
                Return Nothing
            End If

            headerElement = layoutElement.GetDescendant(GetType(HeaderUIElement), cell.Column.Header)

            If headerElement Is Nothing Then
                Return Nothing
            End If
        End If

        Return New UIElement() {headerElement, cellElement}

    End Function

    ''' <summary>
    ''' Uses this drag's container type, so during a cell span resize this is always the row cell
    ''' area.
    ''' </summary>
    Private Function GetLayoutContainingElement(ByVal element As UIElement) As UIElement
        If element Is Nothing Then
            Return Nothing
        End If

        Return element.GetAncestor(DirectCast(Me, Infragistics.Win.Layout.IGridBagLayoutDragManager).GetContainerElementType)
    End Function

    ''' <summary>
    ''' Takes the strategy from the display grid. Returns Nothing when any link from band to display
    ''' control is missing, in which case SetSpanGC skips overlap resolution.
    ''' </summary>
    Private Function GetGridBagLayoutDragStrategy() As GridBagLayoutDragStrategy

        If Band Is Nothing OrElse Band.Layout Is Nothing OrElse Band.Layout.Grid Is Nothing _
            OrElse Band.Layout.Grid.ControlForGridDisplay Is Nothing Then
            Return Nothing
        End If

        Dim dm As UltraGrid = DirectCast(Band.Layout.Grid.ControlForGridDisplay, UltraGrid)
        Return dm.gridBagLayoutDragStrategy

    End Function

    ''' <summary>
    ''' A point is valid only when it lies in a container element of this drag's type whose context
    ''' includes the dragged column's band; each failed step returns False.
    ''' </summary>
    Friend Function IsPointInValidLayoutArea(ByVal pointInControlCoords As System.Drawing.Point) As Boolean

        ' check to see if the band and layout exist
        If Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing Then
            Return False
        End If

        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        ' check to see if the layout is attached to an ultraGrid
        If grid Is Nothing Then
            Return False
        End If

        ' if the layout does exist and we have an instance, then check
        ' to see if the point exists on an element related to the layout
        Dim element As UIElement = DirectCast(DirectCast(grid.DisplayLayout.UIElement, UIElement).ElementFromPoint(pointInControlCoords), UIElement)

        ' check to see if the point exist on any element in the grid
        If element Is Nothing Then
            Return False
        End If

        ' Check to see if the point exist on a containing element for the layout
        Dim containerElementType As System.Type = DirectCast(Me, IGridBagLayoutDragManager).GetContainerElementType
        element = element.GetAncestor(containerElementType)

        If element Is Nothing Then
            Return False
        End If

        ' Ensure the band the point exists on is the proper band for this drag
        Dim containerContext As Object = DirectCast(Me, IGridBagLayoutDragManager).GetContainerElementContext
        If element.HasContext(containerContext, False) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies every band column's info, hidden columns included, into new RowLayoutColumnInfo
    ''' objects, so edits to the live objects leave the snapshot unchanged.
    ''' </summary>
    Private Sub CacheRowLayoutInfo()
        ' The cached info is kept in a member var so it can be restored
        ' if the user cancels the resize.
        Me.cachedRowLayoutInfo = New Hashtable()

        Dim rowLayoutColumnInfo As RowLayoutColumnInfo
        Dim column As UltraGridColumn

        For Each column In Me.Band.columns
            ' Cache each column's old layout info if the user cancels the resize.
            ' ----------------------------------------------------------------------------------
            rowLayoutColumnInfo = New RowLayoutColumnInfo(column)
            rowLayoutColumnInfo.InitializeFrom(column.RowLayoutColumnInfo)
            Me.cachedRowLayoutInfo(column) = rowLayoutColumnInfo

        Next column

    End Sub

    ''' <summary>
    ''' Copies the snapshot back into each column's existing info object. CacheRowLayoutInfo must
    ''' have run first for the same band.
    ''' </summary>
    Private Sub RestoreRowLayoutInfo()
        Dim rowLayoutColumnInfo As RowLayoutColumnInfo
        Dim column As UltraGridColumn

        For Each column In Me.Band.columns
            rowLayoutColumnInfo = TryCast(Me.cachedRowLayoutInfo(column), RowLayoutColumnInfo)
            column.RowLayoutColumnInfo.InitializeFrom(rowLayoutColumnInfo)
        Next column
    End Sub


    ''' <summary>
    ''' Writes the origin and span from each constraint into the info of its key's column. Keys must
    ''' be of this drag's item kind (columns for cell span resizes, headers otherwise), since
    ''' GetRowLayoutColumnInfo maps only that kind.
    ''' </summary>
    Private Sub SetResolvedGCsInternal(ByVal hash As Hashtable)
        Dim header As Object, gc As Infragistics.Win.Layout.GridBagConstraint
        Dim rowLayoutColumnInfo As RowLayoutColumnInfo

        For Each header In hash.Keys

            ' set the new constraints
            gc = DirectCast(hash(header), Infragistics.Win.Layout.GridBagConstraint)
            rowLayoutColumnInfo = Me.GetRowLayoutColumnInfo(TryCast(header, Infragistics.Win.Layout.ILayoutItem))

            rowLayoutColumnInfo.Initialize(gc.OriginX, gc.OriginY, gc.SpanX, gc.SpanY)

        Next

    End Sub


    ''' <summary>
    ''' A column without a band counts as having a separate header area.
    ''' </summary>
    Friend Shared Function GetAreColumnHeadersInSeparateArea(ByVal column As UltraGridColumn) As Boolean
        If column.Band Is Nothing Then
            Return True
        End If

        Return column.Band.AreColumnHeadersInSeparateLayoutArea
    End Function

    ''' <summary>
    ''' Header drags use the card label area in card view, or the band headers area otherwise, but
    ''' only when headers have their own layout area. Cell span resizes and combined layouts always
    ''' use the row cell area.
    ''' </summary>
    Friend Shared Function GetContainerElementType(ByVal column As UltraGridColumn, ByVal dragType As GridBagLayoutDragManager.GridBagLayoutDragType) As System.Type
        Dim isCellSpanResize As Boolean = dragType = GridBagLayoutDragManager.GridBagLayoutDragType.CellSpanResize
        If GridBagLayoutDragManager.GetAreColumnHeadersInSeparateArea(column) Then
            If Not column.Band Is Nothing AndAlso column.Band.CardView Then
                If Not isCellSpanResize Then
                    Return GetType(CardLabelAreaUIElement)
                Else
                    Return GetType(RowCellAreaUIElement)
                End If
            Else
                If Not isCellSpanResize Then
                    Return GetType(BandHeadersUIElement)
                Else
                    Return GetType(RowCellAreaUIElement)
                End If
            End If
        End If
        Return GetType(RowCellAreaUIElement)
    End Function

    ''' <summary>
    ''' Read from the dragged column on every access, so it always reflects that column's current
    ''' band.
    ''' </summary>
    Private ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.columnBeingDragged.Band
        End Get
    End Property

    Friend ReadOnly Property Control() As UltraGridBase
        Get
            If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                Return Me.Band.Layout.Grid
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Visible columns in band order. Unlike GetVisibleLayoutItems, the dragged column is not
    ''' forced in, which is why GetResolvedGCs adds it separately.
    ''' </summary>
    Private Function GetVisibleColumns() As UltraGridColumn()
        ' get an array of all the visible columns
        Dim al As New ArrayList(Me.Band.Columns.Count)
        Dim column As UltraGridColumn
        Dim i As Integer

        For i = 0 To Me.Band.Columns.Count - 1

            column = Me.Band.Columns(i)

            ' only add the columns that are visible in the layout
            If column.IsVisibleInLayout Then
                al.Add(column)
            End If
        Next

        Return DirectCast(al.ToArray(GetType(UltraGridColumn)), UltraGridColumn())
    End Function

    ''' <summary>
    ''' Obtained through the grid's design info interface, so the band's grid must implement it.
    ''' </summary>
    Private ReadOnly Property CellAreaLayoutManager() As GridBagLayoutManager
        Get
            If Not Me.Band Is Nothing Then
                Return DirectCast(Me.Band.Layout.Grid, Design.IGridDesignInfo).GetCellAreaGridBagLayoutManager(Me.Band)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Maps a layout item back to its column's info. The item must match this drag's kind: a header
    ''' passed during a cell span resize, or a column passed during a header drag, gives Nothing.
    ''' </summary>
    Friend Function GetRowLayoutColumnInfo(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem) As RowLayoutColumnInfo

        If Me.dragType = GridBagLayoutDragType.CellSpanResize Then
            Dim col As UltraGridColumn = TryCast(layoutItem, UltraGridColumn)

            If col Is Nothing Then
                ' if no column was found return nothing
                Return Nothing
            End If

            Return col.RowLayoutColumnInfo
        Else
            Dim header As ColumnHeader = TryCast(layoutItem, ColumnHeader)

            If header Is Nothing OrElse header.Column Is Nothing Then
                Return Nothing
            End If

            Return header.Column.RowLayoutColumnInfo
        End If
    End Function

    ''' <summary>
    ''' Info of the dragged column, reached through its layout item for this drag type.
    ''' </summary>
    Friend Function GetDragItemRowLayoutColumnInfo() As RowLayoutColumnInfo
        Debug.Assert(Not Me.columnBeingDragged Is Nothing)
        Return Me.GetRowLayoutColumnInfo(DirectCast(Me, Infragistics.Win.Layout.IGridBagLayoutDragManager).ItemBeingDragged)
    End Function

    ''' <summary>
    ''' Picks the column for cell span resizes and its header for any other drag; the separate area
    ''' check leads to the same choice in both branches.
    ''' </summary>
    Private Function GetLayoutItem(ByVal column As UltraGridColumn) As Infragistics.Win.Layout.ILayoutItem
        If Me.AreColumnHeadersInSeparateArea Then
            If Me.dragType = GridBagLayoutDragType.CellSpanResize Then
                ' return the column so that the span layout manager realizes the layout
                ' item. column.Header won't work. Header implements ILayoutItemSize but
                ' it doesn't implement IGridBagLayoutItem.
                Return column
            End If

            Return column.Header
        End If

        If Me.dragType = GridBagLayoutDragType.CellSpanResize Then
            Return column
        End If

        Return column.Header
    End Function

    ''' <summary>
    ''' Accepts a column, a column header or a RowLayoutColumnInfo and returns the column it belongs
    ''' to; anything else gives Nothing.
    ''' </summary>
    Private Function GetColumn(ByVal layoutItem As Infragistics.Win.Layout.ILayoutItem) As UltraGridColumn
        Dim column As UltraGridColumn = TryCast(layoutItem, UltraGridColumn)
        If Not column Is Nothing Then
            Return column
        End If

        Dim header As ColumnHeader = TryCast(layoutItem, ColumnHeader)
        If Not header Is Nothing Then
            Return header.Column
        End If

        Dim rowLayoutColumnInfo As RowLayoutColumnInfo = TryCast(layoutItem, RowLayoutColumnInfo)
        If Not rowLayoutColumnInfo Is Nothing Then
            Return rowLayoutColumnInfo.Column
        End If

        Return Nothing
    End Function

#End Region ' Methods and Properties

End Class
