' A drop indicator for grid drags, built as a borderless Windows Forms control that is hosted on
' the grid's form (or the grid's topmost ancestor) rather than inside the grid, so it can draw
' above the grid. The constructor creates it hidden with zero bounds. Display offsets the target
' point by the arrow size, calls Setup with the item bounds and orientation, and then either moves
' the control or shows it. Painting skips the background and fills the clip area in solid red.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinDock

''' <summary>
''' Helper class used with the UltraGrid to draw the drop guides used when dragging column header widths
''' </summary>
Partial Friend Class DropGuideWnd
    Inherits System.Windows.Forms.Control
    Implements ILayoutItem
    Implements IDockingAreaEx
    Implements IDockingArea

#Region "Inits and Members"

#Region "Constants"

    ''' <summary>
    ''' With integer division the tail is 9 \ 3 = 3, so TOTAL_ARROW_HEIGHT is 12; Display pulls the
    ''' point back by this amount along the arrow's axis.
    ''' </summary>
    Private Const ARROW_HEIGHT As Integer = 9
    Private Const ARROW_WIDTH As Integer = 9
    Private Const TAIL_HEIGHT As Integer = ARROW_HEIGHT \ 3
    Private Const TAIL_OFFSET As Integer = ARROW_WIDTH \ 3
    Private Const TOTAL_ARROW_HEIGHT As Integer = (ARROW_HEIGHT + TAIL_HEIGHT)

#End Region	' Constants

    ''' <summary>
    ''' Used only to find the control that hosts this window.
    ''' </summary>
    Private grid As UltraGrid = Nothing
''' <summary>
''' Set by SetBitmap, returned by GetBitmap and cleared by Reset.
''' </summary>
Private guideBitmap As System.Drawing.Bitmap = Nothing
Private regionSet As Boolean = False
Private wasLastSetupHorizontalOrientation As Boolean = False
''' <summary>
''' CreateDragWindow zeroes the bounds and hides the control, so the 30x50 size set afterwards is
''' not seen until Display shows the control.
''' </summary>
Friend Sub New(ByVal grid As UltraGrid)
Me.grid = grid

Me.guideBitmap = Nothing
Me.regionSet = False

CreateDragWindow()
Me.Width = 30
Me.Height = 50
End Sub

#End Region	' Inits and Members

' Internal so it can be called from the grid.
'
Friend Sub EnsureCorrectParent()
' A disposed control returns early and keeps its current parent.
If Me.IsDisposed Then
Return
End If

Dim topControl As Control = Nothing
' Exceptions from FindForm are swallowed; a missing form falls through to the walk up the Parent
' chain below.
Try
topControl = grid.FindForm()
Catch
End Try

If topControl Is Nothing Then
topControl = grid
Try
	While Not topControl.Parent Is Nothing
		topControl = topControl.Parent
	End While
Catch
End Try
End If

' The window is not re-added or re-ordered when it already sits on the chosen host.
If Me.Parent Is topControl Then
Return
End If

' Adding the window re-parents it; BringToFront puts it at the top of the z-order so it draws over
' the grid.
topControl.Controls.Add(Me)
Me.BringToFront()
End Sub

    Protected Function CreateDragWindow() As Boolean
        ' An existing handle returns at once, so repeated calls do not reapply styles or reset the
        ' bounds.
        If Me.Created Then
            Return True
        End If

        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' A non-selectable window cannot take focus away from the grid during a drag.
        Me.SetStyle(ControlStyles.Selectable, False)
        Me.SetStyle(ControlStyles.StandardClick, False)

        Me.BackColor = SystemColors.WindowFrame

        Me.EnsureCorrectParent()

' The handle is created with zero bounds and then hidden, so nothing flashes on screen before the
' first Display.
Me.SetBounds(0, 0, 0, 0)

        Me.CreateControl()

        Me.BringToFront()

        Me.Visible = False

        Return True
    End Function

    Friend Function Reset() As Boolean
        Me.guideBitmap = Nothing
        Me.regionSet = False

        Return True
    End Function

    Private Overloads Function Show(ByVal point As Point) As Boolean

        ' The window is positioned and repainted before it becomes visible; Update then forces a
        ' synchronous paint.
        Me.Move(point, True)
        Me.Visible = True
        Me.Update()
        Return True

    End Function

    Private Shadows Function Move(ByVal point As Point) As Boolean
        Return Me.Move(point, True)
    End Function

    ''' <summary>
    ''' point is in screen coordinates and is converted to the parent's client coordinates; with no
    ''' parent it is used unchanged.
    ''' </summary>
    Private Shadows Function Move(ByVal point As Point, ByVal repaint As Boolean) As Boolean
        If Not Me.Parent Is Nothing Then
            point = Me.Parent.PointToClient(point)
        End If
        Me.Location = point

        If repaint Then
            Me.Invalidate()
            Me.Update()
        End If

        Return True
    End Function

' The arrow is displayed horizontally instead of vertically when
' orientationHorizontal is true.
'
    Friend Function Display(ByVal point As Point, ByVal itemBounds As Rectangle, ByVal orientationHorizontal As Boolean) As Boolean
        ' Example: for point (100, 200), horizontal gives (88, 196) and vertical gives (96, 188),
        ' which shifts the window back by the 12-pixel arrow length and 4 pixels across.
        Dim calcPoint As New Point(point.X, point.Y)

        If orientationHorizontal Then
            calcPoint.Y -= 4
            calcPoint.X -= TOTAL_ARROW_HEIGHT
        Else
            calcPoint.Y -= TOTAL_ARROW_HEIGHT
            calcPoint.X -= 4
        End If

        ' Setup runs before the move so the window reflects the current orientation before it is
        ' shown or repositioned.
        Me.Setup(itemBounds, orientationHorizontal)

        If Me.Visible Then
            Me.Move(calcPoint)
        Else
            Me.Show(calcPoint)
        End If
        Return True
    End Function

#Region "Bitmap Functions"

    Friend Sub SetBitmap(ByVal newBitmap As System.Drawing.Bitmap, ByVal width As Integer, ByVal height As Integer)
        Me.guideBitmap = newBitmap
    End Sub

#End Region	' Bitmap Functions

#Region "Overrides"

    ' The background is not painted.
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' Brushes.Red is a shared system brush, so it is not disposed here.
        Dim foreBrush As Brush = System.Drawing.Brushes.Red

        If Not foreBrush Is Nothing Then
            pe.Graphics.FillRectangle(foreBrush, pe.ClipRectangle)
        End If
    End Sub

#End Region	' Overrides

#Region "Get Accessors"

    Friend Function GetBitmap() As System.Drawing.Bitmap
        Return Me.guideBitmap
    End Function

#End Region ' Get Accessors

    ''' <summary>
    ''' Empty minimum and preferred sizes keep layout logic from reserving space for this window.
    ''' </summary>
    Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements ILayoutItem.MinimumSize
        Get
            Return System.Drawing.Size.Empty
        End Get
    End Property

    Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements ILayoutItem.PreferredSize
        Get
            Return System.Drawing.Size.Empty
        End Get
    End Property

    Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements ILayoutItem.IsVisible
        Get
            ' This is false so that the drop indicator control is not
            ' marked dirty until we make the control visible.
            '
            Return False
        End Get
    End Property

    Private ReadOnly Property IDockingArea_PriorityLevel() As Integer Implements IDockingArea.PriorityLevel
        Get
            ' return some arbitrary layer above the highest docking layer
            Return 2
        End Get
    End Property

    Private ReadOnly Property IDockingAreaEx_Position() As DockingAreaPosition Implements IDockingAreaEx.Position
        Get
            Return DockingAreaPosition.Center
        End Get
    End Property
End Class
