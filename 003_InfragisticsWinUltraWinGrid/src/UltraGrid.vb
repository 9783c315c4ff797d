''' <summary>
''' The grid control: shows the rows of its DataSource in bands of columns, with sorting,
''' summaries and filters. What the display and the data need lives in the base class and the
''' DisplayLayout; this class adds the grid's events, its selection and its active cell.
''' </summary>
<LicenseProvider(GetType(UltraLicenseProvider))> _
Public Class UltraGrid
	Inherits UltraGridBase
	Implements ISelectionManager

#Region "Private Members"

	Private eventManagerValue As GridEventManager = Nothing
	Private selectedValue As Selected = Nothing
	Private printManagerValue As PrintManager = Nothing
	Private activeCellValue As UltraGridCell = Nothing

#End Region

#Region "Constructor"

	''' <summary>
	''' Creates an instance.
	''' </summary>
	Public Sub New()
		' The licence is validated like the drop-down's (the provider refuses); a missing licence file is swallowed.
		Try
			System.ComponentModel.LicenseManager.Validate(GetType(UltraGrid), Me)
		Catch ex As System.IO.FileNotFoundException
		End Try
	End Sub

#End Region

#Region "Events"

	Public Event InitializeLayout As InitializeLayoutEventHandler
	Public Event InitializeRow As InitializeRowEventHandler
	Public Event AfterRowInsert As RowEventHandler
	Public Event AfterRowUpdate As RowEventHandler
	Public Event AfterRowsDeleted As EventHandler
	Public Event BeforeRowsDeleted As BeforeRowsDeletedEventHandler
	Public Event BeforeSelectChange As BeforeSelectChangeEventHandler
	Public Event AfterSelectChange As AfterSelectChangeEventHandler
	Public Event CellChange As CellEventHandler
	Public Event CellListSelect As CellEventHandler
	Public Event BeforeCellListDropDown As CancelableCellEventHandler
	Public Event SummaryValueChanged As SummaryValueChangedEventHandler
	Public Event [Error] As ErrorEventHandler

	''' <summary>
	''' The object that tracks which events are being fired and which are disabled.
	''' </summary>
	Public ReadOnly Property EventManager() As GridEventManager
		Get
			If Me.eventManagerValue Is Nothing Then
				Me.eventManagerValue = New GridEventManager(Me)
			End If
			Return Me.eventManagerValue
		End Get
	End Property

	''' <summary>
	''' Raises the grid event with the given id, unless the event manager holds it back.
	''' </summary>
	Friend Sub FireEvent(ByVal id As GridEventIds, ByVal e As EventArgs)
		If Not Me.EventManager.CanFireEvent(id) Then
			Return
		End If

		Me.EventManager.IncrementInProgress(id)
		Try
			Select Case id
				Case GridEventIds.InitializeLayout
					RaiseEvent InitializeLayout(Me, CType(e, InitializeLayoutEventArgs))
				Case GridEventIds.InitializeRow
					RaiseEvent InitializeRow(Me, CType(e, InitializeRowEventArgs))
				Case GridEventIds.AfterRowInsert
					RaiseEvent AfterRowInsert(Me, CType(e, RowEventArgs))
				Case GridEventIds.AfterRowUpdate
					RaiseEvent AfterRowUpdate(Me, CType(e, RowEventArgs))
				Case GridEventIds.AfterRowsDeleted
					RaiseEvent AfterRowsDeleted(Me, If(e, EventArgs.Empty))
				Case GridEventIds.BeforeRowsDeleted
					RaiseEvent BeforeRowsDeleted(Me, CType(e, BeforeRowsDeletedEventArgs))
				Case GridEventIds.BeforeSelectChange
					RaiseEvent BeforeSelectChange(Me, CType(e, BeforeSelectChangeEventArgs))
				Case GridEventIds.AfterSelectChange
					RaiseEvent AfterSelectChange(Me, CType(e, AfterSelectChangeEventArgs))
				Case GridEventIds.CellChange
					RaiseEvent CellChange(Me, CType(e, CellEventArgs))
				Case GridEventIds.CellListSelect
					RaiseEvent CellListSelect(Me, CType(e, CellEventArgs))
				Case GridEventIds.BeforeCellListDropDown
					RaiseEvent BeforeCellListDropDown(Me, CType(e, CancelableCellEventArgs))
				Case GridEventIds.SummaryValueChanged
					RaiseEvent SummaryValueChanged(Me, CType(e, SummaryValueChangedEventArgs))
				Case GridEventIds.Error
					RaiseEvent [Error](Me, CType(e, ErrorEventArgs))
				Case GridEventIds.BeforeSortChange
					Me.OnBeforeSortChange(CType(e, BeforeSortChangeEventArgs))
				Case GridEventIds.AfterSortChange
					Me.OnAfterSortChange(CType(e, BandEventArgs))
				Case GridEventIds.FilterRow
					Me.OnFilterRow(CType(e, FilterRowEventArgs))
				Case GridEventIds.BeforeRowFilterChanged
					Me.OnBeforeRowFilterChanged(CType(e, BeforeRowFilterChangedEventArgs))
				Case GridEventIds.AfterRowFilterChanged
					Me.OnAfterRowFilterChanged(CType(e, AfterRowFilterChangedEventArgs))
				Case GridEventIds.FilterCellValueChanged
					Me.OnFilterCellValueChanged(CType(e, FilterCellValueChangedEventArgs))
				Case GridEventIds.InitializeRowsCollection
					Me.OnInitializeRowsCollection(CType(e, InitializeRowsCollectionEventArgs))
				Case GridEventIds.BeforeColPosChanged
					Me.OnBeforeColPosChanged(CType(e, BeforeColPosChangedEventArgs))
				Case GridEventIds.AfterColPosChanged
					Me.OnAfterColPosChanged(CType(e, AfterColPosChangedEventArgs))
			End Select
		Finally
			Me.EventManager.DecrementInProgress(id)
		End Try
	End Sub

#End Region

#Region "UltraGridBase overrides"

	Friend Overrides Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs, ByVal checkInProgress As Boolean) As Boolean
		Dim eventId As GridEventIds

		' Each common id is mapped to the grid's own id of the same name.
		Select Case id
			Case CommonEventIds.AfterSortChange
				eventId = GridEventIds.AfterSortChange
			Case CommonEventIds.BeforeSortChange
				eventId = GridEventIds.BeforeSortChange
			Case CommonEventIds.FilterRow
				eventId = GridEventIds.FilterRow
			Case CommonEventIds.BeforeColPosChanged
				eventId = GridEventIds.BeforeColPosChanged
			Case CommonEventIds.AfterColPosChanged
				eventId = GridEventIds.AfterColPosChanged
			Case CommonEventIds.AfterRowFilterChanged
				eventId = GridEventIds.AfterRowFilterChanged
			Case CommonEventIds.BeforeRowFilterChanged
				eventId = GridEventIds.BeforeRowFilterChanged
			Case CommonEventIds.FilterCellValueChanged
				eventId = GridEventIds.FilterCellValueChanged
			Case CommonEventIds.InitializeRowsCollection
				eventId = GridEventIds.InitializeRowsCollection
			Case Else
				Return False
		End Select

		If checkInProgress AndAlso Me.EventManager.InProgress(eventId) Then
			Return False
		End If

		Me.FireEvent(eventId, e)
		Return True
	End Function

	Friend Overrides ReadOnly Property HeaderClickActionDefault() As HeaderClickAction
		Get
			Return HeaderClickAction.SortSingle
		End Get
	End Property

	''' <summary>
	''' The grid's state as the key mappings read it: whether there is an active row, an active
	''' cell, and whether that cell is being edited.
	''' </summary>
	Protected Friend Overrides Function GetCurrentState() As Long
		Dim state As UltraGridState = 0
		If Not Me.ActiveRow Is Nothing Then
			state = state Or UltraGridState.Row
		End If
		If Not Me.ActiveCell Is Nothing Then
			state = state Or UltraGridState.Cell
			If Me.ActiveCell.IsInEditMode Then
				state = state Or UltraGridState.InEdit
			End If
		End If
		Return state
	End Function

	Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
		Return Me.KeyActionMappings
	End Function

	Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
		Dim oldRow As UltraGridRow = Me.currentActiveRow
		If Not oldRow Is Nothing Then
			oldRow.InvalidateItemAllRegions()
		End If
		Me.currentActiveRow = newActiveRow
		If Not newActiveRow Is Nothing Then
			newActiveRow.InvalidateItemAllRegions()
		End If
		Return True
	End Function

	Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
		If Not Me.currentActiveRow Is Nothing Then
			' Pending changes of the row are written to the list when asked to.
			If update Then
				Me.currentActiveRow.Update()
			End If
			Me.currentActiveRow.InvalidateItemAllRegions()
		End If
		Me.currentActiveRow = Nothing
		Me.activeCellValue = Nothing
		Return True
	End Function

	Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
		If TypeOf actionCode Is UltraGridAction Then
			Return Me.PerformAction(CType(actionCode, UltraGridAction), shiftKeyDown, ctlKeyDown)
		End If
		Return False
	End Function

	Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
		Me.FireEvent(GridEventIds.InitializeRow, e)
	End Sub

	Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
		MyBase.FireInitializeLayout(e)
		Me.FireEvent(GridEventIds.InitializeLayout, e)
	End Sub

	Protected Friend Overrides ReadOnly Property InInitializeLayout() As Boolean
		Get
			Return Me.EventManager.InProgress(GridEventIds.InitializeLayout)
		End Get
	End Property

	Protected Friend Overrides Function IsEventInProgress(ByVal eventId As [Enum]) As Boolean
		Return Me.EventManager.InProgress(CType(eventId, GridEventIds))
	End Function

	Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
		Get
			If Not Me.DisplayLayout Is Nothing Then
				Return Me.DisplayLayout.UIElement
			End If
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' A key goes the way the editor's keys go: Tab may move on to the next control, and the
	''' grid element performs the actions the key is mapped to in the grid's current state.
	''' </summary>
	Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
		Me.OnKeyDownForwarded(e)
		Me.Invalidate()
	End Sub

	''' <summary>
	''' Typing a character in the active cell puts it into edit mode with the character as its
	''' text.
	''' </summary>
	Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
		MyBase.OnKeyPress(e)
		Dim cell As UltraGridCell = Me.ActiveCell
		If e.Handled OrElse Char.IsControl(e.KeyChar) OrElse cell Is Nothing OrElse cell.IsInEditMode Then
			Return
		End If
		If Not cell.EnterEditMode() Then
			Dim textEditor As EditorWithText = TryCast(cell.EditorResolved, EditorWithText)
			If Not textEditor Is Nothing Then
				textEditor.SelectedText = e.KeyChar.ToString()
			End If
			e.Handled = True
		End If
	End Sub

#End Region

#Region "Selection and active cell"

	''' <summary>
	''' The selected rows and cells.
	''' </summary>
	Public ReadOnly Property Selected() As Selected
		Get
			If Me.selectedValue Is Nothing Then
				Me.selectedValue = New Selected()
			End If
			Return Me.selectedValue
		End Get
	End Property

	Friend ReadOnly Property HasSelectedBeenAllocated() As Boolean
		Get
			Return Not Me.selectedValue Is Nothing
		End Get
	End Property

	''' <summary>
	''' The active cell; setting it makes its row the active row.
	''' </summary>
	Public Property ActiveCell() As UltraGridCell
		Get
			' A cell of a row that is no longer active is not reported.
			If Not Me.activeCellValue Is Nothing AndAlso Not Me.activeCellValue.Row Is Me.ActiveRow Then
				Me.activeCellValue = Nothing
			End If
			Return Me.activeCellValue
		End Get
		Set(ByVal value As UltraGridCell)
			' The cell being edited leaves edit mode first; if it stays in it, it stays active.
			Dim current As UltraGridCell = Me.ActiveCell
			If Not current Is Nothing AndAlso Not current Is value AndAlso current.ExitEditMode() Then
				Return
			End If
			If Not value Is Nothing Then
				Me.ActiveRow = value.Row
			End If
			Me.activeCellValue = value
			Me.Invalidate()
		End Set
	End Property

	Friend ReadOnly Property PrintManager() As PrintManager
		Get
			Return Me.printManagerValue
		End Get
	End Property

#End Region

#Region "ISelectionManager"

	''' <summary>
	''' Keyboard navigation makes the item active: a cell becomes the active cell, a row the
	''' active row. Returns whether that was cancelled.
	''' </summary>
	Private Function ISelectionManager_ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
		Dim cell As UltraGridCell = TryCast(item, UltraGridCell)
		If Not cell Is Nothing Then
			Me.ActiveCell = cell
			Return Not Me.ActiveCell Is cell
		End If
		Dim row As UltraGridRow = TryCast(item, UltraGridRow)
		If Not row Is Nothing Then
			Me.ActiveRow = row
			Return Not Me.ActiveRow Is row
		End If
		Return True
	End Function

	''' <summary>
	''' Rows are selected as the row selectors select them (several with Ctrl or Shift); the
	''' keys move the active cell without selecting cells.
	''' </summary>
	Private Function ISelectionManager_GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
		If TypeOf item Is UltraGridRow Then
			Return New SelectionStrategyExtended(Me)
		End If
		Return New SelectionStrategyNone(Me)
	End Function

	''' <summary>
	''' Selects the row (alone when clearExistingSelection). Returns whether that was cancelled.
	''' </summary>
	Private Function ISelectionManager_SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectItem
		Dim row As UltraGridRow = TryCast(item, UltraGridRow)
		If row Is Nothing Then
			Return True
		End If
		If clearExistingSelection Then
			Me.ClearAllSelected()
		End If
		row.Selected = True
		Return False
	End Function

	Private Function ISelectionManager_SelectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectRange
		Return CType(Me, ISelectionManager).SelectItem(item, False)
	End Function

	Private Function ISelectionManager_UnselectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectItem
		Dim row As UltraGridRow = TryCast(item, UltraGridRow)
		If Not row Is Nothing Then
			row.Selected = False
		End If
		Return False
	End Function

	Private Function ISelectionManager_UnselectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectRange
		Return CType(Me, ISelectionManager).UnselectItem(item, False)
	End Function

	Private Function ISelectionManager_GetControl() As Control Implements ISelectionManager.GetControl
		Return Me
	End Function

	Private Function ISelectionManager_GetPivotItem(ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem
		Return Nothing
	End Function

	Private Function ISelectionManager_IsItemSelectableWithCurrentSelection(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection
		Return True
	End Function

	Private Function ISelectionManager_IsMaxSelectedItemsExceeded(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded
		Return False
	End Function

	Private Function ISelectionManager_ItemNearestPoint(ByVal point As Point, ByVal lastItem As ISelectableItem) As ISelectableItem Implements ISelectionManager.ItemNearestPoint
		Return lastItem
	End Function

	' The grid selects by click and key, not by dragging: the drag members do nothing.

	Private Function ISelectionManager_OnDragStart(ByVal item As ISelectableItem, ByVal mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
		Return False
	End Function

	Private Sub ISelectionManager_OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
	End Sub

	Private Sub ISelectionManager_OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
	End Sub

	Private Sub ISelectionManager_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp
	End Sub

	Private Function ISelectionManager_DoesDragNeedScrollHorizontal(ByVal mouseLoc As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
		Return False
	End Function

	Private Function ISelectionManager_DoesDragNeedScrollVertical(ByVal mouseLoc As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
		Return False
	End Function

	Private Sub ISelectionManager_DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
	End Sub

	Private Sub ISelectionManager_DoDragScrollVertical(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
	End Sub

	Private Sub ISelectionManager_EnterSnakingMode(ByVal item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode
	End Sub

	Private Sub ISelectionManager_ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
	End Sub

	Private Sub ISelectionManager_SetInitialSelection(ByVal item As ISelectableItem) Implements ISelectionManager.SetInitialSelection
	End Sub

	Private Sub ISelectionManager_SetPivotItem(ByVal item As ISelectableItem, ByVal isRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
	End Sub

	Private Sub ISelectionManager_TranslateItem(ByRef item As ISelectableItem) Implements ISelectionManager.TranslateItem
	End Sub

#End Region

#Region "Printing"

	''' <summary>
	''' Prints the grid's rows through the given print document (its print controller decides
	''' where the pages go: a printer or a preview).
	''' </summary>
	Public Sub Print(ByVal document As UltraGridPrintDocument)
		document.Grid = Me
		document.Print()
	End Sub

	''' <summary>
	''' The document starts printing this grid: the print manager that lays the rows out on its
	''' pages is made.
	''' </summary>
	Friend Function PrintDocumentHelper(ByVal document As UltraGridPrintDocument) As Boolean
		Me.DisposePrintHelper()
		Me.printManagerValue = New PrintManager(Me)
		Return True
	End Function

	''' <summary>
	''' Printing ended: the print manager goes.
	''' </summary>
	Friend Sub DisposePrintHelper()
		If Not Me.printManagerValue Is Nothing Then
			Me.printManagerValue.EndPrint()
			Me.printManagerValue = Nothing
		End If
	End Sub

#End Region

#Region "Drawing"

	''' <summary>
	''' The width of the row selector at the left of each row.
	''' </summary>
	Private Const RowSelectorWidth As Integer = 14

	''' <summary>
	''' The height of a line of the table (the headers, a row, a summary).
	''' </summary>
	Private ReadOnly Property LineHeight() As Integer
		Get
			Return Me.Font.Height + 4
		End Get
	End Property

	''' <summary>
	''' The columns of the first band that are shown, in their visible order.
	''' </summary>
	Private Function GetShownColumns() As List(Of UltraGridColumn)
		If Me.DisplayLayout.Bands.Count = 0 Then
			Return New List(Of UltraGridColumn)
		End If
		Return Me.DisplayLayout.Bands(0).GetOrderedVisibleColumns()
	End Function

	''' <summary>
	''' The rows that are shown (not hidden, not filtered out), top to bottom.
	''' </summary>
	Private Function GetShownRows() As List(Of UltraGridRow)
		Dim rows As New List(Of UltraGridRow)
		For i As Integer = 0 To Me.Rows.Count - 1
			If Not Me.Rows(i).HiddenResolved Then
				rows.Add(Me.Rows(i))
			End If
		Next
		Return rows
	End Function

	''' <summary>
	''' What is drawn at the point: a column header (column, no row), a row selector (row, no
	''' column) or a cell (both). Returns False when the point is on none of them.
	''' </summary>
	Friend Function HitTest(ByVal point As Point, ByRef row As UltraGridRow, ByRef column As UltraGridColumn) As Boolean
		row = Nothing
		column = Nothing
		If point.Y < 0 OrElse point.X < 0 Then
			Return False
		End If
		Dim line As Integer = point.Y \ Me.LineHeight
		If line > 0 Then
			Dim rows As List(Of UltraGridRow) = Me.GetShownRows()
			If line > rows.Count Then
				Return False
			End If
			row = rows(line - 1)
		End If
		If point.X < RowSelectorWidth Then
			Return Not row Is Nothing
		End If
		Dim x As Integer = RowSelectorWidth
		For Each shown As UltraGridColumn In Me.GetShownColumns()
			If point.X < x + shown.Width Then
				column = shown
				Return True
			End If
			x += shown.Width
		Next
		Return False
	End Function

	''' <summary>
	''' The rectangle the cell of the row under the column is drawn in.
	''' </summary>
	Friend Function GetCellRectangle(ByVal row As UltraGridRow, ByVal column As UltraGridColumn) As Rectangle
		Dim y As Integer = (Me.GetShownRows().IndexOf(row) + 1) * Me.LineHeight
		Dim x As Integer = RowSelectorWidth
		For Each shown As UltraGridColumn In Me.GetShownColumns()
			If shown Is column Then
				Exit For
			End If
			x += shown.Width
		Next
		Return New Rectangle(x, y, column.Width, Me.LineHeight)
	End Function

	''' <summary>
	''' A click takes the focus (Mono gives none back after a dialog); a click on a column header
	''' sorts by its column as the band's HeaderClickAction says; a click on a row selector
	''' selects the row; a click on a cell activates it.
	''' </summary>
	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		MyBase.OnMouseDown(e)
		If e.Button <> MouseButtons.Left Then
			Return
		End If
		If Not Me.ContainsFocus Then
			Me.Focus()
		End If
		Dim row As UltraGridRow = Nothing
		Dim column As UltraGridColumn = Nothing
		If Not Me.HitTest(e.Location, row, column) Then
			Return
		End If
		If row Is Nothing Then
			column.ClickSortIndicator()
		ElseIf column Is Nothing Then
			' A row selector: the row alone is selected (with Ctrl, it is added to the
			' selection) and becomes the active row.
			If (Control.ModifierKeys And Keys.Control) = 0 Then
				Me.ClearAllSelected()
			End If
			row.Selected = True
			Me.ActiveRow = row
		Else
			' A cell: it becomes the active cell (its row the active row); a double-click puts
			' it into edit mode.
			Dim cell As UltraGridCell = row.Cells(column)
			Me.ActiveCell = cell
			If e.Clicks > 1 AndAlso Me.ActiveCell Is cell Then
				cell.EnterEditMode(True)
			End If
		End If
		Me.Invalidate()
	End Sub

	''' <summary>
	''' Draws the grid as a plain table: the column headers of the first band in their visible
	''' order (a sorted column's with its sort indicator), the rows that are shown (not hidden,
	''' not filtered out) with their row selectors and cell texts, and a line for each of the
	''' band's summary values shown at the bottom, under its source column.
	''' </summary>
	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		' As in the drop-down: from the first paint on, dirtying the grid element invalidates
		' the control, so changes of the rows are drawn.
		If Me.FirstDraw Then
			Me.ResetFirstDrawFlag()
			Me.DisplayLayout.GetColScrollRegions(True).DirtyMetrics()
		End If
		MyBase.OnPaint(e)
		If Me.DisplayLayout.Bands.Count = 0 Then
			Return
		End If

		Dim g As Graphics = e.Graphics
		Dim rowHeight As Integer = Me.LineHeight
		g.FillRectangle(SystemBrushes.Window, Me.ClientRectangle)

		Dim columns As List(Of UltraGridColumn) = Me.GetShownColumns()

		Dim y As Integer = 0
		Me.DrawTableLine(g, y, rowHeight, columns, Nothing, Nothing)
		y += rowHeight
		For Each row As UltraGridRow In Me.GetShownRows()
			Me.DrawTableLine(g, y, rowHeight, columns, row, Nothing)
			y += rowHeight
		Next
		For i As Integer = 0 To Me.Rows.SummaryValues.Count - 1
			If (Me.Rows.SummaryValues(i).SummarySettings.SummaryDisplayAreaResolved And SummaryDisplayAreas.Bottom) <> SummaryDisplayAreas.None Then
				Me.DrawTableLine(g, y, rowHeight, columns, Nothing, Me.Rows.SummaryValues(i))
				y += rowHeight
			End If
		Next
	End Sub

	''' <summary>
	''' Draws one line of the table: the header captions (no row, no summary), the row's
	''' selector and cell texts, or the summary's text under its source column.
	''' </summary>
	Private Sub DrawTableLine(ByVal g As Graphics, ByVal y As Integer, ByVal height As Integer, ByVal columns As List(Of UltraGridColumn), ByVal row As UltraGridRow, ByVal summary As SummaryValue)
		If summary Is Nothing Then
			Dim selectorRect As New Rectangle(0, y, RowSelectorWidth, height)
			g.FillRectangle(SystemBrushes.Control, selectorRect)
			g.DrawRectangle(SystemPens.ControlDark, selectorRect)
			' The active row's selector points at it.
			If Not row Is Nothing AndAlso row Is Me.ActiveRow Then
				Dim cy As Integer = y + height \ 2
				g.FillPolygon(SystemBrushes.ControlText, New Point() {New Point(4, cy - 4), New Point(4, cy + 4), New Point(9, cy)})
			End If
		End If
		Dim selected As Boolean = Not row Is Nothing AndAlso row.Selected
		Dim x As Integer = RowSelectorWidth
		For Each column As UltraGridColumn In columns
			Dim cellRect As New Rectangle(x, y, column.Width, height)
			Dim text As String
			If Not row Is Nothing Then
				text = row.GetCellText(column)
			ElseIf Not summary Is Nothing Then
				text = If(summary.SummarySettings.SourceColumn Is column, summary.SummaryText, String.Empty)
			Else
				text = column.Header.Caption
			End If
			If row Is Nothing Then
				g.FillRectangle(SystemBrushes.Control, cellRect)
			ElseIf selected Then
				g.FillRectangle(SystemBrushes.Highlight, cellRect)
			End If
			g.DrawRectangle(SystemPens.ControlDark, cellRect)
			' A summary's text may run on past its column; a cell's text is cut short.
			TextRenderer.DrawText(g, text, Me.Font, Rectangle.Inflate(cellRect, -2, 0), If(selected, SystemColors.HighlightText, SystemColors.ControlText), TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or If(summary Is Nothing, TextFormatFlags.EndEllipsis, TextFormatFlags.NoClipping))
			If row Is Nothing AndAlso summary Is Nothing Then
				Me.DrawSortIndicator(g, cellRect, column.SortIndicator)
			ElseIf Not row Is Nothing AndAlso Not Me.ActiveCell Is Nothing AndAlso Me.ActiveCell.Row Is row AndAlso Me.ActiveCell.Column Is column Then
				' The active cell is framed.
				g.DrawRectangle(SystemPens.ControlText, cellRect.X + 1, cellRect.Y + 1, cellRect.Width - 2, cellRect.Height - 2)
			End If
			x += column.Width
		Next
	End Sub

	''' <summary>
	''' Draws a sorted column's indicator at the right of its header: a triangle pointing up
	''' (ascending) or down (descending).
	''' </summary>
	Private Sub DrawSortIndicator(ByVal g As Graphics, ByVal headerRect As Rectangle, ByVal indicator As SortIndicator)
		If SortIndicator.Ascending <> indicator AndAlso SortIndicator.Descending <> indicator Then
			Return
		End If
		Dim cx As Integer = headerRect.Right - 8
		Dim cy As Integer = headerRect.Top + headerRect.Height \ 2
		Dim points() As Point
		If SortIndicator.Ascending = indicator Then
			points = New Point() {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)}
		Else
			points = New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)}
		End If
		g.FillPolygon(SystemBrushes.ControlText, points)
	End Sub

#End Region

#Region "Actions"

	''' <summary>
	''' Performs a grid action (leave edit mode, move to the next row, expand a row...), as the
	''' keys mapped to it would. Returns whether it was performed.
	''' </summary>
	Public Function PerformAction(ByVal actionCode As UltraGridAction) As Boolean
		Return Me.PerformAction(actionCode, False, False)
	End Function

	''' <summary>
	''' Performs a grid action as with the Shift and Ctrl keys in the given state.
	''' </summary>
	Public Function PerformAction(ByVal actionCode As UltraGridAction, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
		Return Me.DisplayLayout.PerformAction(actionCode, shiftKeyDown, ctlKeyDown)
	End Function

#End Region

	Friend ReadOnly Property ActiveCellInternal() As UltraGridCell

	''' <summary>
	''' Unselects every selected row, cell and column. Returns whether that was cancelled:
	''' False, nothing cancels it.
	''' </summary>
	Friend Function ClearAllSelected() As Boolean
		Me.ClearSelectedRows()
		Me.ClearSelectedCells()
		If Me.HasSelectedBeenAllocated Then
			Me.Selected.Columns.Clear()
		End If
		Return False
	End Function

	''' <summary>
	''' Unselects the selected cells.
	''' </summary>
	Friend Sub ClearSelectedCells()
		If Not Me.HasSelectedBeenAllocated Then
			Return
		End If
		For i As Integer = Me.Selected.Cells.Count - 1 To 0 Step -1
			Me.Selected.Cells(i).Selected = False
		Next
		Me.Selected.Cells.Clear()
	End Sub

	''' <summary>
	''' Unselects the selected rows (each row leaves the Selected rows as it is unselected).
	''' </summary>
	Friend Sub ClearSelectedRows()
		If Not Me.HasSelectedBeenAllocated Then
			Return
		End If
		For i As Integer = Me.Selected.Rows.Count - 1 To 0 Step -1
			Me.Selected.Rows(i).Selected = False
		Next
	End Sub

	''' <summary>
	''' Deletes the selected rows (those the band lets be deleted), asking first when
	''' displayPrompt is set and the BeforeRowsDeleted event leaves the prompt on.
	''' </summary>
	Friend Sub DeleteSelectedRows(ByVal displayPrompt As Boolean)
		Me.DisplayLayout.DeleteSelectedRows(True, displayPrompt)
	End Sub

	Friend Sub DragSpanEnd(ByVal spanSizeTooltipPos As Point, ByVal value2 As CellUIElementBase, ByVal header As ColumnHeader, ByVal column As UltraGridColumn)
	End Sub

	Friend Sub DragSpanMove(ByVal clientPoint As Point, ByVal value2 As CellUIElementBase, ByVal header As ColumnHeader, ByVal column As UltraGridColumn)
	End Sub

	Friend Property editorWantedLastKeyDown() As Boolean

	Friend Sub EnsureTempActiveRowAssigned()
	End Sub

	Friend ReadOnly Property gridBagLayoutDragStrategy() As Global.Infragistics.Win.Layout.GridBagLayoutDragStrategy

	Friend ReadOnly Property HasSwapDropDown() As Boolean

	''' <summary>
	''' A data error (a value a cell refused, a row that could not be deleted) is raised as the
	''' grid's Error event, as the layout raises its own.
	''' </summary>
	Friend Sub InternalHandleDataError(ByVal de As DataErrorInfo)
		Me.FireEvent(GridEventIds.Error, New ErrorEventArgs(de))
	End Sub

	Friend ReadOnly Property InvalidateCellOnMouseEnterLeave() As Boolean

	Friend Function IsActiveCellFirstVisibleCell() As Boolean
		Return Nothing
	End Function

	Friend Function IsActiveCellLastVisibleCell() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property IsUpdating() As Boolean

	Private keyActionMappingsValue As GridKeyActionMappings = Nothing

	''' <summary>
	''' The grid's key to action mappings (made with the defaults when first asked for).
	''' </summary>
	Friend ReadOnly Property KeyActionMappings() As GridKeyActionMappings
		Get
			If Me.keyActionMappingsValue Is Nothing Then
				Me.keyActionMappingsValue = New GridKeyActionMappings()
			End If
			Return Me.keyActionMappingsValue
		End Get
	End Property

	Friend ReadOnly Property Printing_DontInitializeRows() As Boolean

	Friend Sub ResetGridBagLayoutDragStrategy()
	End Sub

	Friend ReadOnly Property SpanResizeCursorHoriz() As Global.System.Windows.Forms.Cursor

	Friend ReadOnly Property SpanResizeCursorVert() As Global.System.Windows.Forms.Cursor

	Friend Function StartRowLayoutSpanResizeDrag(ByVal column As UltraGridColumn, ByVal allowHorizontal As Boolean, ByVal allowVertical As Boolean) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SwapDropDown() As Object

	Friend Property UpdateMode() As UpdateMode

End Class
