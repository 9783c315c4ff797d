#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win

#End Region ' Imports

' ////////////////////////////////////////////////////////////
' DragEffect helper class
' ////////////////////////////////////////////////////////////
'
Friend Class DragEffect

#Region "Private Vars"

    '
    ' Private Vars
    '
    Private m_currentCursor As CurrentCursor

    ''' <summary>
    ''' One drag image window and one drop guide window are kept per grid and created on first
    ''' use. A drag runs Setup, Display, OnDragMove for each move, then OnLeftButtonUp or
    ''' OnCancelMode, both of which end in TerminateMove.
    ''' </summary>
    Private m_dragStrategy As DragStrategy = Nothing
    Private m_dragWnd As DragEffectWnd = Nothing
    Private grid As UltraGrid = Nothing
    Private m_dropGuideWnd As DropGuideWnd = Nothing
    Private m_dragType As DragType = Infragistics.Win.UltraWinGrid.DragType.Bitmap

    ''' <summary>
    ''' This is in grid client coordinates. It is set by ShowDropGuides and emptied by
    ''' HideDropGuides; while empty, the OnDragMove shortcut is off.
    ''' </summary>
    Private activeItemRect As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty
    Private m_validCursor As System.Windows.Forms.Cursor = Nothing
    Private m_invalidCursor As System.Windows.Forms.Cursor = Nothing

    Private lastColScrollRegionPosition As Integer = -1

#End Region

#Region "Constructor"

    '
    ' Constructor
    '
    Friend Sub New(ByVal grid As UltraGrid)
        Me.grid = grid

        m_dragStrategy = Nothing
        m_dragWnd = Nothing
        m_dragType = Infragistics.Win.UltraWinGrid.DragType.Bitmap
        m_currentCursor = Infragistics.Win.UltraWinGrid.CurrentCursor.None
        m_validCursor = Nothing
        m_invalidCursor = Nothing

        m_dropGuideWnd = Nothing

        activeItemRect = System.Drawing.Rectangle.Empty
    End Sub

#End Region

#Region "Setup"

    '
    '    Setup
    '
    Friend Function Setup(ByVal strategy As DragStrategy, ByVal dragType As DragType) As Boolean
        m_dragStrategy = strategy
        m_dragType = dragType

        ' Reading DragWnd creates the window on first use. Reset disposes the previous drag
        ' bitmap and zeroes the size before the header supplies a new one.
        If Not (DragWnd Is Nothing) Then
            m_dragWnd.Reset()
        End If

        ' The grid may sit on a different form than when the window was made, so the window is
        ' re-parented.
        If Not (m_dragWnd Is Nothing) Then
            m_dragWnd.EnsureCorrectParent()
        End If

        ' Reading DropGuideWnd creates the guide window too, so both windows exist once Setup
        ' has run.
        If Not (Me.DropGuideWnd Is Nothing) Then
            m_dropGuideWnd.EnsureCorrectParent()
        End If

        '  Let the header set up its bitmap.
        If Not (m_dragStrategy Is Nothing) Then
            ' The header is passed this effect, through which it can reach SetBitmap; that
            ' needs the drag window created above.
            Dim item As HeaderBase = m_dragStrategy.GetDragBitmapItem()
            If Not (item Is Nothing) Then
                item.SetDragBitmap(Me, m_dragStrategy.IsMultiItemDrag())
            End If
        End If

        Return True
    End Function

    Friend ReadOnly Property DragType() As DragType
        Get
            Return m_dragType
        End Get
    End Property

    Friend ReadOnly Property DragStrategy() As DragStrategy
        Get
            Return m_dragStrategy
        End Get
    End Property

    Friend ReadOnly Property DragWindow() As System.Windows.Forms.Control
        Get
            Return m_dragWnd
        End Get
    End Property

    ''' <summary>
    ''' This does nothing when no drag window exists, e.g. after the window was disposed.
    ''' </summary>
    Friend Sub SetBitmap(ByVal newBitmap As Bitmap, ByVal width As Integer, ByVal height As Integer, ByVal windowRegion As Region)
        If Not (m_dragWnd Is Nothing) Then
            m_dragWnd.SetBitmap(newBitmap, width, height, windowRegion)
        End If
    End Sub

#End Region

#Region "Cursor"

    '
    '    current cursor
    '
    Friend Sub SetCursorToCurrent()
        Dim cursor As System.Windows.Forms.Cursor = Nothing

        ' Unset custom cursors fall back to Arrow for Valid and No for Invalid.
        Select Case Me.CurrentCursor
            Case Infragistics.Win.UltraWinGrid.CurrentCursor.Valid
                If m_validCursor IsNot Nothing Then
                    cursor = m_validCursor
                Else
                    cursor = System.Windows.Forms.Cursors.Arrow
                End If

            Case Infragistics.Win.UltraWinGrid.CurrentCursor.Invalid
                If m_invalidCursor IsNot Nothing Then
                    cursor = m_invalidCursor
                Else
                    cursor = System.Windows.Forms.Cursors.No
                End If

            Case Infragistics.Win.UltraWinGrid.CurrentCursor.None
                cursor = System.Windows.Forms.Cursors.Default

            Case Else
                cursor = System.Windows.Forms.Cursors.Default

        End Select

        If cursor IsNot Nothing Then
            System.Windows.Forms.Cursor.Current = cursor
        End If
    End Sub 'SetCursorToCurrent

    '
    '    current cursor
    '
    Friend Property CurrentCursor() As CurrentCursor
        Get
            Return m_currentCursor
        End Get
        Set(ByVal Value As CurrentCursor)
            ' Assigning the current value is ignored, so Cursor.Current is only pushed on a
            ' change.
            If m_currentCursor <> Value Then
                m_currentCursor = Value

                SetCursorToCurrent()
            End If
        End Set
    End Property 'CurrentCursor


    ' ValidCursor, InvalidCursor properties for customizing cursors
    '
    Friend Property ValidCursor() As System.Windows.Forms.Cursor
        Get
            Return m_validCursor
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            ' The new cursor is not applied immediately; it is used the next time
            ' SetCursorToCurrent runs.
            m_validCursor = Value
        End Set
    End Property 'ValidCursor

    Friend Property InvalidCursor() As System.Windows.Forms.Cursor
        Get
            Return m_invalidCursor
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            m_invalidCursor = Value
        End Set
    End Property

#End Region

#Region "Display"

    '
    '   Display()
    '
    Friend Sub Display()
        ' Point.Empty places the window at (-Width \ 2, -Height) in its parent until the first
        ' OnDragMove moves it under the mouse.
        If Not (m_dragWnd Is Nothing) Then
            Dim pt As Point = System.Drawing.Point.Empty

            m_dragWnd.Show(pt)
        End If

        '  Set the mouse cursor state now that we've displayed our
        '  drag effect wndw.
        '
        Me.CurrentCursor = Infragistics.Win.UltraWinGrid.CurrentCursor.Valid
    End Sub 'Display

#End Region

#Region "OnDragMove"

    '
    '   OnDragMove
    '
    Friend Sub OnDragMove(ByVal mouseLoc As Point)
        ' If the active scroll region's position has changed then always go
        ' through the full drop location logic.
        '
        Dim performFullDropLogic As Boolean = True
        If Not Me.grid Is Nothing AndAlso Not Me.grid.ActiveColScrollRegion Is Nothing Then
            Dim scrollRegionPos As Integer = Me.grid.ActiveColScrollRegion.Position
            ' Setting this to False when the region has scrolled since the last move turns off
            ' the shortcut below, because activeItemRect was computed from item bounds before
            ' the scroll. The field starts at -1, so the first move also skips the shortcut
            ' unless the region reports -1.
            If Me.lastColScrollRegionPosition <> scrollRegionPos Then
                performFullDropLogic = False
            End If
            Me.lastColScrollRegionPosition = scrollRegionPos
        End If

        ' if the current location is within the active items rect then
        ' just move the drag wnd and repaint the display
        If performFullDropLogic AndAlso Not activeItemRect.IsEmpty AndAlso activeItemRect.Contains(mouseLoc) Then
            ' convert to a screen point
            If Not grid Is Nothing Then
                mouseLoc = grid.PointToScreen(mouseLoc)
            End If

            '	move
            If Not (m_dragWnd Is Nothing) Then
                m_dragWnd.Move(mouseLoc)
            End If

            'update affected windows
            If Not (grid Is Nothing) Then
                grid.Update()
            End If

            Exit Sub
        End If

        Dim locationIsValid As Boolean = False
        Dim dropLocationInfo As New DropLocationInfo()

        Dim itemBounds As New Rectangle(0, 0, 0, 0)
        If Me.m_dragStrategy Is Nothing Then
            Return
        End If

        ' IsLocationValid takes the point ByRef and may raise it by half the drag window
        ' height. The drag image must still follow the real mouse, so the unshifted point is
        ' kept for the move at the end.
        Dim originalPoint As Point = mouseLoc

        '  Check the location and get the drop location info
        '  and the bounds of the item.
        locationIsValid = IsLocationValid(mouseLoc, dropLocationInfo, itemBounds)

        If Not locationIsValid Then
            '  If the location is not valid, change the current cursor to
            '  the Invalid state and hide our drop guide wndw.
            '
            Me.CurrentCursor = Infragistics.Win.UltraWinGrid.CurrentCursor.Invalid

            HideDropGuides()
        Else

            Me.CurrentCursor = Infragistics.Win.UltraWinGrid.CurrentCursor.Valid

            If Me.m_dragStrategy.IsDropValid(mouseLoc, dropLocationInfo, itemBounds) Then
                ' This must run before CalcDropGuideDisplayPoint and ShowDropGuides. They read
                ' IsDropTargetCardLabel, which compares these bounds with the group-by box.
                dropLocationInfo.SetDropTargetItemBounds(itemBounds)

                Dim shouldShowDropGuideIfAfterPreviousPosHidsHeaderAtEdge As Boolean = True

                Me.m_dragStrategy.GetDropLocation(dropLocationInfo, mouseLoc, itemBounds)

                Dim dropGuideDisplayPoint As Point = Me.CalcDropGuideDisplayPoint(itemBounds, dropLocationInfo)

                ' The guide is suppressed only when GetRegionFromOrigin finds no column scroll
                ' region for its X, for X - 2 and for X + 2. A guide within 2 pixels of a
                ' region is still allowed.
                If Not (grid.DisplayLayout Is Nothing) AndAlso Not (grid.DisplayLayout.GetColScrollRegions(False) Is Nothing) AndAlso _
                    Nothing Is grid.DisplayLayout.GetColScrollRegions(False).GetRegionFromOrigin(dropGuideDisplayPoint.X) AndAlso _
                    Nothing Is grid.DisplayLayout.GetColScrollRegions(False).GetRegionFromOrigin(dropGuideDisplayPoint.X - 2) AndAlso _
                    Nothing Is grid.DisplayLayout.GetColScrollRegions(False).GetRegionFromOrigin(dropGuideDisplayPoint.X + 2) Then

                    shouldShowDropGuideIfAfterPreviousPosHidsHeaderAtEdge = False

                End If

                If Not (dropLocationInfo.GridItem Is Nothing) Then
                    ' The drop location has a grid item.
                    '
                    Dim pUIElementSource As UIElement = grid.DisplayLayout.GetUIElement(False)
                    Dim pUIElement As UIElement = Nothing

                    If Not (pUIElementSource Is Nothing) Then
                        ' Get the element at the given location.
                        '
                        pUIElement = pUIElementSource.ElementFromPoint(mouseLoc)

                        Dim pColumnUIElement As UIElement = Nothing

                        '  If the element is not a column header element then get
                        '  it's parent (since sometimes when the cursor sits on the edge, we'll
                        '  not get a column header element returned from element from point.)
                        '
                        If TypeOf pUIElement Is HeaderUIElement Then
                            pColumnUIElement = pUIElement
                        Else
                            pColumnUIElement = pUIElement.GetAncestor(GetType(HeaderUIElement))
                        End If

                        ' When no header is found, the element may lie in the group-by box.
                        ' The button matching the grid item is then used for the visibility
                        ' test if found, otherwise the box element itself.
                        If Nothing Is pColumnUIElement Then
                            pColumnUIElement = pUIElement.GetAncestor(GetType(GroupByBoxUIElement))
                            If Not (pColumnUIElement Is Nothing) Then
                                Dim pButtonUIElement As UIElement = Nothing
                                If Not (dropLocationInfo.GridItem Is Nothing) Then
                                    pButtonUIElement = pColumnUIElement.GetDescendant(GetType(GroupByButtonUIElement), dropLocationInfo.GridItem)
                                ElseIf Not (dropLocationInfo.GroupByBand Is Nothing) Then
                                    pButtonUIElement = pColumnUIElement.GetDescendant(GetType(GroupByBandLabelUIElement), dropLocationInfo.GroupByBand)
                                End If

                                If Not (pButtonUIElement Is Nothing) Then
                                    pColumnUIElement = pButtonUIElement
                                End If
                            End If
                        End If

                        pUIElement = pColumnUIElement
                    End If

                    If Not (pUIElement Is Nothing) Then
                        ' A fully visible header shows the guides directly. A clipped one
                        ' shows them only when the guide point lies on or next to its visible
                        ' part, so guides never mark a cut-off portion.
                        If pUIElement.IsFullyVisible AndAlso shouldShowDropGuideIfAfterPreviousPosHidsHeaderAtEdge Then
                            ShowDropGuides(dropLocationInfo, mouseLoc, itemBounds)
                        Else
                            Dim rectCol As Rectangle = pUIElement.ClipRect

                            Dim dropGuidePosRect As Rectangle = New Rectangle(dropGuideDisplayPoint.X, dropGuideDisplayPoint.Y, 1, 1)
                            dropGuidePosRect.Inflate(4, 4)

                            ' Rectangle.Contains excludes the right edge, so an After guide at
                            ' the header's right edge lies just outside its rect; testing X -
                            ' 1 catches that case. The inflated rect is 9x9 around the guide
                            ' point, e.g. (100,20) gives (96,16,9,9), so a header clipped to
                            ' within about 4 pixels of the guide still shows it.
                            If (rectCol.Contains(dropGuideDisplayPoint) OrElse rectCol.Contains(New Point(dropGuideDisplayPoint.X - 1, dropGuideDisplayPoint.Y)) OrElse Not Rectangle.Intersect(rectCol, dropGuidePosRect).IsEmpty) _
                                AndAlso shouldShowDropGuideIfAfterPreviousPosHidsHeaderAtEdge Then
                                ' If the header is visible then show the drop guides. Otherwise
                                ' if the element is clipped, then don't display the drop guides
                                ' so you don't see the drop guides from cut-off columns.
                                '
                                ShowDropGuides(dropLocationInfo, mouseLoc, itemBounds)
                            Else
                                HideDropGuides()
                            End If
                        End If
                    End If

                ElseIf shouldShowDropGuideIfAfterPreviousPosHidsHeaderAtEdge Then
                    If Not itemBounds.IsEmpty Then
                        ShowDropGuides(dropLocationInfo, mouseLoc, itemBounds)
                    Else
                        HideDropGuides()
                    End If

                ElseIf itemBounds.IsEmpty Then
                    HideDropGuides()
                End If
            Else
                ' If the drop is not valid then hide the drag guides.
                '
                HideDropGuides()
            End If
        End If

        ' convert to a screen point
        '
        If Not grid Is Nothing Then
            originalPoint = grid.PointToScreen(originalPoint)
        End If 'screen

        '	move drag window.
        '
        If Not (m_dragWnd Is Nothing) Then
            m_dragWnd.Move(originalPoint)
        End If

        'update affected windows
        If Not (grid Is Nothing) Then
            grid.Update()
        End If
    End Sub 'OnDragMove

#End Region

#Region "OnLeftButtonUp"

    '
    '  On Left Button Up
    '
    Friend Sub OnLeftButtonUp(ByVal mouseLoc As Point)
        '  Drop only when the current cursor indicates a valid location.
        '
        If (Not m_dragStrategy Is Nothing AndAlso Infragistics.Win.UltraWinGrid.CurrentCursor.Valid = Me.CurrentCursor) Then

            '  On Drop
            '
            Dim dropLocationInfo As New DropLocationInfo(), _
                itemBounds As New Rectangle()

            ' The release point is tested again with the same point adjustment the moves used.
            If Me.IsLocationValid(mouseLoc, dropLocationInfo, itemBounds) Then
                ' First get the active column region so we can keep track of its scroll
                ' position before and after the drop.
                '
                Dim activeRegion As ColScrollRegion = If(Me.grid IsNot Nothing, Me.grid.ActiveColScrollRegion, Nothing)

                ' Get the header for drop target so we can keep track of its positon
                '
                Dim targetHeader As HeaderBase = Nothing
                If dropLocationInfo IsNot Nothing Then
                    Dim dropHeader As HeaderBase
                    If Not dropLocationInfo.IsDropTargetColumn Then
                        dropHeader = dropLocationInfo.GroupHeader
                    Else
                        dropHeader = dropLocationInfo.ColumnHeader
                    End If
                    targetHeader = dropHeader
                End If

                ' If the drop target is a fixed header then we will want to scroll
                ' the active scrollable region so the target header is visible since
                ' the drop operation will move certain headers to be sorted first, 
                ' which can make the drop target header possibly scroll out of view.
                '
                Dim targetIsFixedHeader As Boolean = If(Not targetHeader Is Nothing AndAlso Not activeRegion Is Nothing, targetHeader.Band.IsHeaderFixed(activeRegion, targetHeader), False)

                ' Keep track whether to try scrolling the drop target into view or not.
                ' We will not scroll the target into view if at least one of the header
                ' being moved is a fixed header because in such cases we would not want
                ' the scrollable region scrolled.
                '
                Dim tryScrollingDropTargtIntoView As Boolean = True

                ' Check the drag items only if there is an active region, a strategy
                ' and drag items to check.
                '
                If Not activeRegion Is Nothing AndAlso Not Me.m_dragStrategy Is Nothing AndAlso Not dropLocationInfo Is Nothing AndAlso Not (Me.m_dragStrategy.DragItems Is Nothing) AndAlso Me.m_dragStrategy.DragItems.Count > 0 Then

                    ' Check whether the selected items contain any fixed header, if they do
                    ' then don't scroll the target into view. tryScrollingDropTargtIntoView
                    ' variable is initialized to True above, so that if none of the selected
                    ' items is a fixed header then we can still attempt to scroll the target into view.
                    '
                    Dim i As Integer = 0
                    ' The loop stops at the first fixed drag item. Items that are not
                    ' HeaderBase are skipped.
                    Do While tryScrollingDropTargtIntoView AndAlso i < m_dragStrategy.DragItems.Count
                        Dim headerBase As HeaderBase = TryCast(m_dragStrategy.DragItems(i), HeaderBase)
                        If Not headerBase Is Nothing AndAlso headerBase.Band.IsHeaderFixed(activeRegion, headerBase) Then
                            tryScrollingDropTargtIntoView = False
                        End If

                        i += 1
                    Loop

                End If

                ' Call the actual drop method on the strategy
                '
                Me.m_dragStrategy.Drop(mouseLoc, dropLocationInfo, itemBounds)
                ' Every guard is evaluated again after Drop, so a drop that leaves no drag
                ' items does no scrolling.
                If Not activeRegion Is Nothing AndAlso Not Me.m_dragStrategy Is Nothing AndAlso Not dropLocationInfo Is Nothing AndAlso Not (Me.m_dragStrategy.DragItems Is Nothing) AndAlso Me.m_dragStrategy.DragItems.Count > 0 AndAlso Not (targetHeader Is Nothing) Then
                    If targetIsFixedHeader Then
                        ' targetIsFixedHeader indicates that the target header was a fixed header 
                        ' before the drag and drop of column was initiated. If tryScrollingDropTargtIntoView
                        ' is True then the drag items contained no fixed headers which means the drop 
                        ' operation would most likely have pushed all fixed headers to the extreme left,
                        ' and that there are some non-fixed headers scrolled into view which we can 
                        ' drop after (last fixed header). When such headers are dropped after target 
                        ' header the target can go out of view. Therefore, try scrolling the target 
                        ' into view.
                        '
                        If tryScrollingDropTargtIntoView Then
                            ' This scrolls to the first non-fixed header rather than to
                            ' targetHeader itself, so the scrollable headers are shown from
                            ' their start, next to the fixed ones.
                            Dim firstNonFixedHeader As HeaderBase = targetHeader.Band.GetFirstNonFixedHeader(activeRegion)
                            If Not firstNonFixedHeader Is Nothing Then
                                activeRegion.ScrollHeaderIntoView(firstNonFixedHeader, False)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Call termination code.
        '
        Me.TerminateMove()
    End Sub 'OnLeftButtonUp

    '
    '  On Cancel Mode
    '
    Friend Sub OnCancelMode()
        Me.TerminateMove()
    End Sub 'OnCancelMode 

#End Region

#Region "TerminateMove"
    '
    '   Terminate the effect
    Private Function TerminateMove() As Boolean

        '	Hide our drag wnd and drop guide wnd.
        '
        If Not (m_dragWnd Is Nothing) Then
            m_dragWnd.Hide()
        End If

        If Not (m_dropGuideWnd Is Nothing) Then
            m_dropGuideWnd.Hide()
        End If
        activeItemRect = System.Drawing.Rectangle.Empty

        '  Set the mouse cursor state to the normal arrow.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        m_currentCursor = Infragistics.Win.UltraWinGrid.CurrentCursor.None

        m_dragStrategy = Nothing
        Return True
    End Function 'TerminateMove 

#End Region

#Region "DropGuide"

    '
    ' Shows the drop guides at the drop location
    ' and remembers the active item rect.
    '
    Friend Function ShowDropGuides(ByVal dropLocationInfo As DropLocationInfo, _
                            ByVal point As Point, _
                            ByVal itemBounds As Rectangle) As Boolean

        ' Empty bounds, a missing guide window or no strategy return False and leave
        ' activeItemRect unchanged.
        If itemBounds.IsEmpty Then
            Return False
        End If

        If Nothing Is m_dropGuideWnd OrElse Nothing Is m_dragStrategy Then
            Return False
        End If

        '  Get the actual rects for the drop guide wndw. These
        ' adjust for the postion of the drop in relation to the
        ' mouse and as such they may not be the same as the item's
        m_dragStrategy.GetDropLocation(dropLocationInfo, point, itemBounds)

        ' Display the drop guides based on their new position
        '
        Dim displayPoint As Point = Me.CalcDropGuideDisplayPoint(itemBounds, dropLocationInfo)

        ' activeItemRect covers the half of the item between the guide and the item's middle.
        ' Example: with bounds X=50 and Width=80, Before gives X 50, Width 40, and After gives
        ' X 90, Width 40. Card labels split the height the same way. Integer division drops
        ' the odd pixel, so Width 81 gives halves of 40.
        If dropLocationInfo.IsDropTargetCardLabel Then
            activeItemRect.X = itemBounds.Left
            activeItemRect.Width = itemBounds.Width

            If DropLocation.Before = dropLocationInfo.DropLocation Then
                activeItemRect.Y = displayPoint.Y
                activeItemRect.Height = itemBounds.Y + itemBounds.Height \ 2 - activeItemRect.Y

            ElseIf DropLocation.After = dropLocationInfo.DropLocation Then
                activeItemRect.Y = itemBounds.Bottom - itemBounds.Height \ 2
                activeItemRect.Height = itemBounds.Bottom - activeItemRect.Y
            End If
        Else
            activeItemRect.Y = itemBounds.Top
            activeItemRect.Height = itemBounds.Height

            If DropLocation.Before = dropLocationInfo.DropLocation Then
                activeItemRect.X = displayPoint.X
                activeItemRect.Width = itemBounds.Left + itemBounds.Width \ 2 - activeItemRect.Left

            ElseIf DropLocation.After = dropLocationInfo.DropLocation Then
                activeItemRect.X = itemBounds.Right - itemBounds.Width \ 2
                activeItemRect.Width = itemBounds.Right - activeItemRect.X
            End If
        End If
        ' convert to a screen point
        '
        If Not grid Is Nothing Then
            ' Only the display point is converted to screen coordinates; itemBounds is passed
            ' in grid coordinates.
            displayPoint = grid.PointToScreen(displayPoint)
        End If 'screen

        Me.DropGuideWnd.Display(displayPoint, itemBounds, dropLocationInfo.IsDropTargetCardLabel)

        Return True
    End Function 'ShowDropGuides

    '
    ' Hides the drop guides and clears the active item rect.
    '
    Friend Function HideDropGuides() As Boolean
        ' This returns False only when no guide window exists. activeItemRect is cleared
        ' either way, which turns off the OnDragMove shortcut.
        Dim b As Boolean = False
        If Not (m_dropGuideWnd Is Nothing) Then
            m_dropGuideWnd.Hide()
            b = True
        End If
        activeItemRect = System.Drawing.Rectangle.Empty
        Return b
    End Function 'HideDropGuides

#End Region

#Region "IsLocationValid"

    '
    ' IsLocationValid
    '
    Friend Function IsLocationValid(ByRef point As Point, _
                         ByVal dropLocationInfo As DropLocationInfo, _
                         ByRef itemBounds As Rectangle) As Boolean
        ' The strategy is asked first at the point itself, then at the point raised by half
        ' the drag window height; e.g. Y 200 with a 30 pixel window becomes 185. On success
        ' the ByRef point is replaced by the point that passed. Both attempts fill the same
        ' dropLocationInfo and itemBounds.
        If Nothing Is m_dragStrategy Then
            Return False
        End If

        Dim locationIsValid As Boolean = False
        Dim origWndHeight As Integer = 0

        ' We reposition the drag window under the cursor by an offset.  We want to 
        ' determine if the element at the point at which the drag window was originally
        ' displayed is valid or if its the element at the cursor's current location that
        ' matters.  UWG1477. 

        If Not (m_dragWnd Is Nothing) Then
            origWndHeight = m_dragWnd.Height
        End If

        Dim adjustedPoint As New Point(point.X, point.Y)

        adjustedPoint = point

        locationIsValid = m_dragStrategy.IsLocationValid(adjustedPoint, dropLocationInfo, itemBounds)

        If locationIsValid Then
            point = adjustedPoint
            Return True
        End If

        ' if we are dragging a column then for our dropping of column onto the group
        ' by box purpose check if we are dragging over the group by box and
        ' return if we are. This avoids repositioning and rechecking of drop
        ' validity in that area.
        '
        If TypeOf m_dragStrategy Is DragStrategyColumn Then
            Dim pUIElementSource As UIElement = grid.DisplayLayout.GetUIElement(False)
            pUIElementSource = pUIElementSource.GetDescendant(GetType(GroupByBoxUIElement))
            If Not pUIElementSource Is Nothing AndAlso pUIElementSource.Rect.Contains(point) Then Return False
        End If

        ' If the location is not valid, then modify adjustedPoint
        '  by moving it under the mouse pointer and check again
        '
        If grid.gridBagLayoutDragStrategy Is Nothing Then
            ' When gridBagLayoutDragStrategy is set the point is not raised, so the second
            ' call repeats the first at the same point.
            adjustedPoint.Y = adjustedPoint.Y - (origWndHeight \ 2)
        End If

        locationIsValid = m_dragStrategy.IsLocationValid(adjustedPoint, dropLocationInfo, itemBounds)

        If locationIsValid Then
            point = adjustedPoint
            Return True
        End If

        ' This is always False here.
        Return locationIsValid
    End Function 'IsLocationValid

#End Region

#Region "CalcDropGuideDisplayPoint"

    ' Calculates the point at which the drop guides are displayed.
    '
    Friend Function CalcDropGuideDisplayPoint(ByVal itemBounds As Rectangle, ByVal dropLocationInfo As DropLocationInfo) As Point
        ' Card labels are stacked, so their guide sits on the top or bottom edge at the item's
        ' X. Other headers get the left or right edge at the item's top. Example: bounds
        ' (50,10,80,20) with After give (130,10); a card label with After gives (50,30). For a
        ' non-card location that is neither Before nor After, X stays 0.
        Dim location As DropLocation = dropLocationInfo.DropLocation

        Dim point As Point = System.Drawing.Point.Empty

        If dropLocationInfo.IsDropTargetCardLabel Then
            point.X = itemBounds.X

            If DropLocation.Before = location Then
                point.Y = itemBounds.Top
            Else
                point.Y = itemBounds.Bottom
            End If
        Else

            '  adjust for the placement of the drop guide wndw
            '
            point.Y = itemBounds.Top

            If DropLocation.Before = location Then
                point.X = itemBounds.Left

            ElseIf DropLocation.After = location Then
                point.X = itemBounds.Right
            End If
        End If

        Return point
    End Function

#End Region

#Region "DragEffectWndEvents"

    '
    '	Disposed event handler.
    '
    Private Sub dragWnd_Disposed(ByVal sender As Object, ByVal e As EventArgs)
        ' With the field cleared, the DragWnd property builds a new window on next use.
        RemoveHandler m_dragWnd.Disposed, New EventHandler(AddressOf dragWnd_Disposed)
        m_dragWnd = Nothing
    End Sub 'dragWnd_Disposed


#End Region

#Region "DropGuidewndEvents"

    '
    '	Disposed event handler.
    '
    Private Sub dropGuideWnd_Disposed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler m_dropGuideWnd.Disposed, _
              New EventHandler(AddressOf dropGuideWnd_Disposed)

        ' With the field cleared, the DropGuideWnd property builds a new guide window on next
        ' use.
        m_dropGuideWnd = Nothing
    End Sub 'dropGuideWnd_Disposed


#End Region

#Region "DragWnd"

    Private ReadOnly Property DragWnd() As DragEffectWnd
        Get
            ' dragWnd_Disposed clears the field, so a disposed window is replaced by a fresh
            ' one here.
            If m_dragWnd Is Nothing Then
                m_dragWnd = New DragEffectWnd(Me.grid)

                AddHandler m_dragWnd.Disposed, New EventHandler(AddressOf dragWnd_Disposed)
            End If

            Return m_dragWnd
        End Get
    End Property


#End Region

#Region "DropGuideWnd"

    '
    '	DropGuideWnd getter
    '
    Private ReadOnly Property DropGuideWnd() As DropGuideWnd
        Get

            If m_dropGuideWnd Is Nothing Then
                m_dropGuideWnd = New DropGuideWnd(Me.grid)

                ' subscribe 
                '
                AddHandler m_dropGuideWnd.Disposed, _
                     New EventHandler(AddressOf dropGuideWnd_Disposed)

            End If

            Return m_dropGuideWnd
        End Get
    End Property


#End Region

End Class 'DragEffect

' ////////////////////////////////////////////////////////////
' DragEffectWnd Control Class
' ////////////////////////////////////////////////////////////
'
Friend Class DragEffectWnd
    Inherits Control
    Implements Infragistics.Win.Layout.ILayoutItem, Infragistics.Win.UltraWinDock.IDockingAreaEx, Infragistics.Win.UltraWinDock.IDockingArea

#Region "Private Vars"

    Private grid As UltraGrid = Nothing
    Private bitmap As Bitmap = Nothing

#End Region 'Private Vars

#Region "Constructor"

    '
    '	Construction / Destruction
    '
    Friend Sub New(ByVal grid As UltraGrid)
        Me.grid = grid
        Me.bitmap = Nothing

        CreateDragWindow()
    End Sub

#End Region 'Constructor

#Region "IsVisible"

    ' We need to prevent this control from being added to the layout when it is re-parented
    '
    Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements Infragistics.Win.Layout.ILayoutItem.IsVisible
        Get
            Return False
        End Get
    End Property

#End Region 'IsVisible

#Region "PreferredSize"

    Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements Infragistics.Win.Layout.ILayoutItem.PreferredSize
        Get
            Return Size.Empty
        End Get
    End Property

    Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements Infragistics.Win.Layout.ILayoutItem.MinimumSize
        Get
            Return Size.Empty
        End Get
    End Property

#End Region

#Region "Reset"

    '
    '   ResetDragBitmap
    '
    Friend Function Reset() As Boolean
        ' Destroy our drag bitmap and
        '   set our window width and height to 0.
        '
        If Not (Nothing Is bitmap) Then
            ' The window owns its bitmap. The bitmap is disposed here and when SetBitmap
            ' replaces it, so a bitmap must not be used elsewhere once handed over.
            bitmap.Dispose()
        End If

        bitmap = Nothing

        MyBase.Width = 0
        MyBase.Height = 0

        Return True
    End Function 'Reset

#End Region 'Reset

#Region "Show"

    '
    '	Show - Shows the window at the given location
    Friend Overloads Function Show(ByVal point As Point) As Boolean
        ' Set the displaypoint
        '
        Dim displayPoint As Point = AdjustDisplayPoint(point)

        ' The point is used as parent client coordinates here, unlike Move, which converts
        ' from screen coordinates.
        MyBase.SetBounds(displayPoint.X, displayPoint.Y, MyBase.Width, MyBase.Height)

        ' Show the window
        '
        MyBase.BringToFront()
        MyBase.Visible = True

        Return True
    End Function 'Show 

#End Region 'Show

#Region "Move"

    '
    '   Move - Moves the window to the given location
    '
    Friend Shadows Function Move(ByVal point As Point) As Boolean
        Return Me.Move(point, True)
    End Function 'Move

    Friend Shadows Function Move(ByVal point As Point, ByVal repaint As Boolean) As Boolean
        ' Move the Window
        If Not (Nothing Is MyBase.Parent) Then
            ' Move takes screen coordinates; without a parent the point is used unchanged.
            point = MyBase.Parent.PointToClient(point)
        End If
        MyBase.Location = AdjustDisplayPoint(point)


        ' Refresh the window
        '
        If repaint Then
            ' Update paints at once rather than waiting for a later paint message, so the
            ' image keeps pace with each mouse move.
            MyBase.Invalidate()
            MyBase.Update()
        End If

        Return True
    End Function 'Move

#End Region

#Region "SetBitmap"

    '
    ' SetBitmap
    Friend Sub SetBitmap(ByVal newBitmap As Bitmap, ByVal width As Integer, ByVal height As Integer, ByVal windowRegion As Region)
        ' Free the old bitmap if it is not null
        If Not (Nothing Is bitmap) Then
            bitmap.Dispose()
        End If
        ' Set the Bitmap
        '
        bitmap = newBitmap

        ' Set the window width and height
        '
        MyBase.Width = width
        ' The size comes from the arguments, not from the bitmap.
        MyBase.Height = height

        ' Set the region for the window
        '
        MyBase.Region = windowRegion

        ' Explicitly invalidate our window.
        '
        MyBase.Invalidate()
    End Sub

#End Region 'SetBitmap

#Region "OnPaint"

    '
    '  OnPaintBackground
    '
    ' Overrode OnPaintBackground and made it do nothing.
    '
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

    '
    '	OnPaint 
    '
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        ' With the background erase skipped, the BackColor does not flash under the image.
        ' Without a bitmap only a sunken border is drawn.
        If Not (bitmap Is Nothing) Then
            If Not (bitmap Is Nothing) Then
                pe.Graphics.DrawImageUnscaled(bitmap, 0, 0)
            End If

        Else

            ControlPaint.DrawBorder3D(pe.Graphics, MyBase.ClientRectangle, Border3DStyle.Sunken, Border3DSide.All)

        End If
    End Sub

#End Region

#Region "CreateDragWindow"

    '
    ' EnsureCorrectParent
    '
    Friend Sub EnsureCorrectParent()
        ' A disposed window cannot be added to a form's Controls.
        If MyBase.IsDisposed Then
            Return
        End If

        Dim pWndForm As Control = Nothing

        ' Exceptions from FindForm are swallowed; the fallback below then walks up to the
        ' grid's top-level parent.
        Try
            ' If the grid is on a form, make sure the dragbitmap
            ' window stays on that form.
            '
            pWndForm = grid.FindForm()

        Catch
        End Try

        If pWndForm Is Nothing Then
            ' Otherwise use the grid's top-level parent.
            '
            pWndForm = grid

            Try
                Do Until pWndForm.Parent Is Nothing
                    pWndForm = pWndForm.Parent
                Loop

            Catch
            End Try
        End If


        ' The dragbitmap window stays on top even if
        ' the parent of the grid becomes active
        '
        If MyBase.Parent Is pWndForm Then
            Return
        End If

        ' Adding the window to the form's Controls takes it off any previous parent.
        ' BringToFront keeps it above the form's other children.
        pWndForm.Controls.Add(Me)
        Me.BringToFront()

    End Sub 'EnsureCorrectParent

    '
    '	CreateDragWindow
    '
    Protected Function CreateDragWindow() As Boolean
        If MyBase.Created Then
            Return True
        End If

        ' DoubleBuffer avoids flicker, since the window repaints on every move. A
        ' non-selectable window cannot take focus from the grid.
        MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
        MyBase.SetStyle(ControlStyles.Selectable, False)
        MyBase.SetStyle(ControlStyles.StandardClick, False)

        BackColor = SystemColors.WindowFrame

        Me.EnsureCorrectParent()

        ' The window starts with zero bounds and hidden. Nothing shows until SetBitmap sizes
        ' it and Show makes it visible.
        MyBase.SetBounds(0, 0, 0, 0)
        MyBase.CreateControl()

        MyBase.BringToFront()

        MyBase.Visible = False


        Return True
    End Function 'CreateDragWindow 

#End Region 'CreateDragWindow  

#Region "Position"

    '
    ' GetBitmap helper function
    ' ////////////////////////////////////////////////////////////
    Protected Function GetBitmap() As Bitmap
        Return Me.bitmap
    End Function

    '
    ' Adjust point for top left position of cursor relative to bitmap
    ' ////////////////////////////////////////////////////////////
    Protected Function AdjustDisplayPoint(ByVal point As Point) As Point
        ' This puts the mouse at the bottom centre of the image. Example: a 100x20 window at
        ' (300,200) gives (250,180).
        Dim displayPoint As Point = point

        ' Figure out the center of the bitmap and adjust the
        ' display point so that we position the window so that
        ' the mouse cursor appears to be centered below the bitmap
        '
        displayPoint.X = displayPoint.X - MyBase.Width \ 2
        displayPoint.Y = displayPoint.Y - MyBase.Height

        Return displayPoint
    End Function

#End Region 'Position

#Region "IDockingAreaEx Interface Implementation"

    Private ReadOnly Property IDockingAreaEx_Position() As Infragistics.Win.UltraWinDock.DockingAreaPosition Implements Infragistics.Win.UltraWinDock.IDockingAreaEx.Position
        Get
            Return CType(Infragistics.Win.UltraWinDock.DockingAreaPosition.Float, Infragistics.Win.UltraWinDock.DockingAreaPosition)
        End Get
    End Property

#End Region 'IDockingAreaEx Interface Implementation

#Region "IDockingArea Interface Implementation"

    Private ReadOnly Property IDockingArea_PriorityLevel() As Integer Implements Infragistics.Win.UltraWinDock.IDockingArea.PriorityLevel
        Get
            Return 1
        End Get
    End Property

#End Region 'IDockingArea Interface Implementation

End Class 'DragEffectWnd

' ////////////////////////////////////////////////////////////
' DropLocationInfo - Useful to store information about the target
'   of the drop. Has getters to get the appropriate column depending
'   on where the drop will actually occur
' ////////////////////////////////////////////////////////////
'

#Region "DropLocationInfo"
''' <summary>
''' The drag strategy fills this on each location test, and it is read again to place the guides
''' and perform the drop.
''' </summary>
Friend Class DropLocationInfo
#Region "Private Members"

    Protected location As DropLocation

    Protected m_level As Integer
    Protected m_dropLocation As DropLocation
    Protected m_gridItem As GridItemBase = Nothing
    Protected m_groupHeader As GroupHeader = Nothing

    Protected m_groupByBox As GroupByBox = Nothing
    Protected m_groupByBand As UltraGridBand = Nothing
    Protected m_groupBySortedColsInsertIndex As Integer = -1

    '  Use this variable to find out if IsDropTargetCardLabel.  Don't expose it since you
    '   need the column's uielement's rect to fully determine whether it is a card label.
    '
    Private dropTargetItemBounds As Rectangle = Rectangle.Empty

#End Region ' Private Members

#Region "Constructors"

    Friend Sub New()
        m_gridItem = Nothing
        location = DropLocation.Before
        m_groupHeader = Nothing
        ' Level stays -1 unless set, or passed to the group constructor.
        m_level = -1

        m_groupByBox = Nothing
        m_groupByBand = Nothing
    End Sub

    Friend Sub New(ByVal gridItem As GridItemBase, ByVal dropLoccation As DropLocation)
        Me.m_gridItem = gridItem
        location = dropLoccation
        m_groupHeader = Nothing
        m_level = -1
    End Sub

    Friend Sub New(ByVal dropLocation As DropLocation, ByVal group As UltraGridGroup, ByVal level As Integer)
        m_gridItem = Nothing
        location = dropLocation
        Me.m_groupHeader = If(group IsNot Nothing, group.Header, Nothing)
        Me.m_level = level

    End Sub

    ''' <summary>
    ''' This constructor leaves location at the zero value of DropLocation.
    ''' </summary>
    Friend Sub New(ByVal groupByBox As GroupByBox)
        Me.m_gridItem = Nothing
        Me.m_groupByBox = groupByBox
        Me.m_groupHeader = Nothing
        Me.m_level = -1
    End Sub
#End Region ' Constructors

#Region "InternalGetters"

    Friend ReadOnly Property GroupByBox() As GroupByBox
        Get
            Return m_groupByBox
        End Get
    End Property

    Friend Property GridItem() As GridItemBase
        Get
            Return m_gridItem
        End Get
        Set(ByVal Value As GridItemBase)
            m_gridItem = Value
        End Set
    End Property

    ' Holds the level in the GroupByBox 
    ' where the item should be dropped
    '
    Friend Property Level() As Integer
        Get
            Return m_level
        End Get
        Set(ByVal Value As Integer)
            m_level = Value
        End Set
    End Property

    ' Specifies the band to drop to by including the band's 
    ' header in the drop target in the group-by-box instead of dropping onto 
    ' or before a header.
    ' If this property is set then that means we will drop the column into the
    ' end of the group-by-band.
    '
    Friend Property GroupByBand() As UltraGridBand
        Get
            Return m_groupByBand
        End Get
        Set(ByVal Value As UltraGridBand)
            m_groupByBand = Value
        End Set
    End Property

    ' This will be used in coordination with the GroupByBand property when
    ' a column is dragged to the end of the group-by-band. In such a case in
    ' order to group-by sort the columns instead of just adding the columns to
    ' the group-by-band top-level row, we need an index indicating where to
    ' insert this new column in the SortedColumns collection.
    ' 
    Friend Property GroupBySortedColsInsertIndex() As Integer
        Get
            Return m_groupBySortedColsInsertIndex
        End Get
        Set(ByVal Value As Integer)
            m_groupBySortedColsInsertIndex = Value
        End Set
    End Property
#End Region

#Region "Getters"


    '	    If the drop target is a column get its ColumnHeader
    '
    Friend ReadOnly Property ColumnHeader() As ColumnHeader
        Get
            If Me.IsDropTargetColumn Then
                Return CType(m_gridItem, ColumnHeader)
            End If
            Return Nothing
        End Get
    End Property

    '   If the drop target is a group, or it is a column then attempt
    '   to get the group's header 
    '
    Friend Property GroupHeader() As GroupHeader
        Get
            ' Precedence is a group item first, then an explicitly set group header, then the
            ' target column's group.
            If Me.IsDropTargetGroup Then
                Return CType(m_gridItem, GroupHeader)
            ElseIf Me.m_groupHeader IsNot Nothing Then
                Return m_groupHeader
            ElseIf Me.IsDropTargetColumn Then
                Return Me.ColumnHeader.Column.Group.Header
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As GroupHeader)
            m_groupHeader = Value
        End Set
    End Property

    '	DropLocation
    Friend Property DropLocation() As DropLocation
        Get
            Return location
        End Get
        Set(ByVal Value As DropLocation)
            location = Value
        End Set
    End Property
#End Region ' Getters

#Region "Setters"

    Friend Sub SetDropTargetItemBounds(ByVal rect As Rectangle)
        Me.dropTargetItemBounds = rect
    End Sub

#End Region ' Setters

#Region "Helper Methods"

    '	IsDropTargetCardLabel
    '
    Friend ReadOnly Property IsDropTargetCardLabel() As Boolean
        Get
            ' Only column headers in a card-view band count. One whose bounds overlap the
            ' group-by box does not, so its guides use the header layout in
            ' CalcDropGuideDisplayPoint.
            If Not Me.IsDropTargetColumn OrElse Me.ColumnHeader Is Nothing Then
                Return False
            End If

            If Me.ColumnHeader.Column.Band.CardView Then
                Dim layoutGroupByBox As GroupByBox = If(Me.ColumnHeader.Column.Band.Layout.HasGroupByBox, Me.ColumnHeader.Column.Band.Layout.GroupByBox, Nothing)

                If Not layoutGroupByBox Is Nothing Then
                    Dim groupByBoxElem As UIElement = layoutGroupByBox.UIElement
                    If Not groupByBoxElem Is Nothing Then
                        ' Check if the drop target bounds actually intersect with the GroupByBox
                        '
                        If groupByBoxElem.Rect.IntersectsWith(dropTargetItemBounds) Then
                            Return False
                        End If
                    End If

                End If

                Return True
            End If

            Return False
        End Get
    End Property

    '	IsDropTargetColumn
    '
    Friend ReadOnly Property IsDropTargetColumn() As Boolean
        Get
            ' Grid items can have multiple select change types so check against
            ' the select change type rather than bitwise anding the flags.
            '
            If m_gridItem IsNot Nothing AndAlso m_gridItem.SelectChangeType = SelectChange.Col Then
                Return True
            End If

            Return False
        End Get
    End Property

    '	IsDropTargetGroup
    '
    Friend ReadOnly Property IsDropTargetGroup() As Boolean
        Get
            If m_gridItem IsNot Nothing AndAlso SelectChange.Group = m_gridItem.SelectChangeType Then
                Return True
            End If

            Return False
        End Get
    End Property

    '	IsDropTargetGroupByBandLabel
    '
    Friend ReadOnly Property IsDropTargetGroupByBandLabel() As Boolean
        Get
            ' GroupByBand specifies the band whose header when dropped over the group-by-box will
            ' cause the column being moved to be dropped into the group-by-band at the end.
            '
            Return Nothing IsNot GroupByBand
        End Get
    End Property

    '	IsDropTargetEmptyLevel
    '
    Friend ReadOnly Property IsDropTargetEmptyLevel() As Boolean
        Get

            ' This is True whenever no grid item is set, including a new instance or one built
            ' for a group-by box.
            If m_gridItem Is Nothing Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

#End Region ' Helper Methods
End Class 'DropLocationInfo

#End Region ' DropLocationInfo
