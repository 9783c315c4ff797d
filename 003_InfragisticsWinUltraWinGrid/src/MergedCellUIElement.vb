' Overlays a vertically merged run of grid cells for one column with a single element that shows
' the merged value through one embeddable editor element. Initialize records the merged cell and
' the vertical extent, clears the cached lists and marks the children dirty. The caller must then
' fill RowElements before the next VerifyChildElements. That call runs PositionSelf, which finds
' each spanned row's cell element, links it back to this element, records active, edit and
' selection state, resolves the cached appearance, and computes the rect, the self clip rect and
' the drawn border sides. Drawing skips backgrounds and repaints the children again, clipped to
' the partly selected and active regions, using state appearances that are swapped into
' cachedAppData and restored afterwards. Hit testing, invalidation, region and focus all honour
' the self clip rect, and they leave out an active cell that is in edit mode.
#Region "Using directives"

Imports System
Imports System.Collections
Imports System.Drawing
Imports System.Windows.Forms

#End Region ' Using directives

#Region "MergedCellUIElement Class"

Public Class MergedCellUIElement
	Inherits AdjustableUIElement

#Region "Private variables"

	''' <summary>
	''' Row elements the merged cell spans, top to bottom; PositionSelf treats the first and last
	''' entries as the vertical bounds. ResetCachedInfo clears the list, so it must be refilled
	''' after each Initialize.
	''' </summary>
	Private rowElementList As ArrayList = Nothing
	''' <summary>
	''' Cell elements of this column found inside those rows, in row order; each is linked back to
	''' this element through SetMergedCellElement.
	''' </summary>
	Private cellElementList As ArrayList = Nothing

	Private activeCellElem As CellUIElement = Nothing
	Private activeRowElem As RowCellAreaUIElement = Nothing
	''' <summary>
	''' True only when the active cell is in edit mode and lies in the active scroll region; that
	''' cell element is then unlinked, and its rect is cut out of this element's region.
	''' </summary>
	Private isActiveCellElemInEditMode As Boolean = False
	''' <summary>
	''' Number of found cells whose row or allocated cell is selected; comparing it with
	''' CellElements.Count decides whether the whole element resolves as selected or only a partial
	''' selected region is repainted.
	''' </summary>
	Private selectedCellsCount As Integer = 0

	''' <summary>
	''' Vertical extent passed to Initialize; the horizontal position comes from the first cell
	''' element in PositionSelf.
	''' </summary>
	Private elemTop As Integer = 0
	Private elemHeight As Integer = 0
	''' <summary>
	''' Empty means no clipping beyond Rect; when set, it drives Contains, IntersectInvalidRect,
	''' CreateRegion and child positioning, and Offset moves it along with Rect.
	''' </summary>
	Private selfClipRect As Rectangle = Rectangle.Empty
	Private cellBorderStyle As UIElementBorderStyle = Win.UIElementBorderStyle.Default
	Private drawnBorderSides As Border3DSide = Border3DSide.All

	''' <summary>
	''' Appearance resolved in InitCellElemsList; DrawChildElements temporarily replaces it with the
	''' active or selected appearance and restores it in its Finally block.
	''' </summary>
	Private cachedAppData As AppearanceData = New AppearanceData

	''' <summary>
	''' Column cache version last seen by PositionSelf. Initialize decrements it, so a stored value
	''' V becomes V-1 and no longer equals a column version of V, which forces the full Rect
	''' assignment.
	''' </summary>
	Private verifiedCellChildElementsCacheVersion As Integer = -1

#End Region ' Private variables

#Region "constructors"

	''' <summary>
	''' Leaves PrimaryContext unset, so Initialize must run before any member that reads MergedCell.
	''' </summary>
	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent, False, False)
	End Sub

	''' <summary>
	''' Looks up the merged cell for the row and column and throws if the cell is not merged; top
	''' and height start at zero.
	''' </summary>
	Public Sub New(ByVal parent As UIElement, ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
		MyBase.New(parent, True, True)

		Dim merged As MergedCell = column.GetMergedCell(row)

		If merged Is Nothing Then
			Throw New InvalidOperationException("Cell designated by the specified row and column is not merged with any other cell.")
		End If

		Me.Initialize(merged, 0, 0)

	End Sub

#End Region ' constructors

#Region "Public properties"

	''' <summary>
	''' Always the start row of the merged cell, so Cell and GetContext report the topmost cell of
	''' the run.
	''' </summary>
	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me.MergedCell.StartRow

		End Get
	End Property

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return Me.MergedCell.Column
		End Get
	End Property

	Public ReadOnly Property Cell() As UltraGridCell
		Get
			If Me.Row Is Nothing OrElse Me.Column Is Nothing Then
				Return Nothing
			End If

			Return Me.Row.Cells(Me.Column)
		End Get
	End Property

#End Region ' Public properties

#Region "Friend properties"

	' MergedCell property so internally we can write code that doesn't have
	' to have code like: Me.Column.GetMergedCell( Me.Row ) to get the MergedCell.
	'
	Friend ReadOnly Property MergedCell() As MergedCell
		Get
			' PrimaryContext is set only by Initialize; DirectCast throws if it holds another
			' type.
			Return DirectCast(Me.PrimaryContext, MergedCell)
		End Get
	End Property

	Friend ReadOnly Property RowElements() As ArrayList
		Get
			If Nothing Is Me.rowElementList Then
				Me.rowElementList = New ArrayList
			End If

			Return Me.rowElementList
		End Get
	End Property

	Friend ReadOnly Property CellElements() As ArrayList
		Get
			If Nothing Is Me.cellElementList Then
				Me.cellElementList = New ArrayList
			End If

			Return Me.cellElementList
		End Get
	End Property

#End Region ' Friend properties

#Region "Private/Internal methods"

	''' <summary>
	''' Marks the children dirty so the next VerifyChildElements repositions the element, and clears
	''' both cached lists.
	''' </summary>
	Friend Sub Initialize(ByVal mergedCell As MergedCell, ByVal top As Integer, ByVal height As Integer)
		If mergedCell Is Nothing Then
			Throw New ArgumentNullException("mergedCell")
		End If

		Me.elemTop = top
		Me.elemHeight = height

		' Optimizations
		' Reset verified cell child elements cache version if the child elements are dirty
		' otherwise verifiedCellChildElementsCacheVersion gets out of sync. Specifically
		' do it if the merged cell changed.
		'
		If Me.childElementsCollectionDirty OrElse Not Object.ReferenceEquals(Me.PrimaryContext, mergedCell) Then
			' Lowering the version makes the PositionSelf fast path fail when the merged cell
			' changed or the children were already dirty.
			Me.verifiedCellChildElementsCacheVersion -= 1
		End If

		Me.childElementsCollectionDirty = True
		Me.PrimaryContext = mergedCell

		Me.ResetCachedInfo()
	End Sub

	''' <summary>
	''' Unlinks only the cell elements that still point to this element, so one already claimed by
	''' another merged element keeps its link; also clears the active, edit and selection state.
	''' </summary>
	Private Sub ResetCellElemsList()
		Me.activeCellElem = Nothing
		Me.activeRowElem = Nothing
		Me.selectedCellsCount = 0
		Me.isActiveCellElemInEditMode = False

		If Not Me.cellElementList Is Nothing Then
			Dim i As Integer
			For i = 0 To Me.cellElementList.Count - 1
				Dim cellElemToReset As CellUIElement = CType(Me.cellElementList(i), CellUIElement)
				If Object.ReferenceEquals(Me, cellElemToReset.MergedCellElement) Then
					cellElemToReset.SetMergedCellElement(Nothing)
				End If
			Next i

			Me.cellElementList.Clear()
		End If
	End Sub

	Private Sub InitCellElemsList()
		Me.ResetCellElemsList()

		Dim merged As MergedCell = Me.MergedCell
		Dim col As UltraGridColumn = merged.Column
		Dim layout As UltraGridLayout = col.Band.Layout
		Dim activeCell As UltraGridCell = layout.ActiveCellInternal
		Dim activeRow As UltraGridRow = layout.ActiveRowInternal

		' Start the search with the likely cell element index in the row cell area and
		' use that to find the cell elem faster.
		Dim likelyCellElemIndex As Integer = merged.ParentCollection.likelyCellElementIndex
		Dim i As Integer
		Dim count As Integer = Me.RowElements.Count
		For i = 0 To count - 1
			' Rows without a RowCellAreaUIElement descendant contribute no cell element and are
			' skipped.
			Dim rowAreaElem As RowCellAreaUIElement = CType(CType(Me.rowElementList(i), RowUIElementBase).GetDescendant(GetType(RowCellAreaUIElement)), RowCellAreaUIElement)

			If Not rowAreaElem Is Nothing Then
				Dim cellElem As CellUIElement = Nothing

				Dim cellUIElements As UIElementsCollection = rowAreaElem.ChildElements

				' Both the bounds check and the Column identity check are needed because the same
				' index can hold a different column's cell in another row.
				If likelyCellElemIndex >= 0 AndAlso likelyCellElemIndex < cellUIElements.Count Then
					Dim cellElemTmp As CellUIElement = TryCast(cellUIElements(likelyCellElemIndex), CellUIElement)
					If Not cellElemTmp Is Nothing AndAlso Object.ReferenceEquals(col, cellElemTmp.Column) Then
						cellElem = cellElemTmp
					End If
				End If

				If cellElem Is Nothing Then
					cellElem = CType(rowAreaElem.GetDescendant(GetType(CellUIElement), col), CellUIElement)

					If Not cellElem Is Nothing Then
						' The index found by search becomes the hint for the following rows and is
						' stored back for other merged cells.
						likelyCellElemIndex = cellUIElements.IndexOf(cellElem)
					End If
				End If

				If Not cellElem Is Nothing Then
					' Linked at once; if this turns out to be the active cell in edit mode, it is
					' unlinked again just below.
					cellElem.SetMergedCellElement(Me)

					Me.CellElements.Add(cellElem)

					Dim rowElem As UltraGridRow = rowAreaElem.Row

					If Not rowElem Is Nothing Then
						Dim rowCell As UltraGridCell = rowElem.GetCellIfAllocated(col)

						If Object.ReferenceEquals(rowElem, activeRow) Then
							Me.activeRowElem = rowAreaElem
						End If

						If Not rowCell Is Nothing AndAlso Object.ReferenceEquals(rowCell, activeCell) Then
							Me.activeCellElem = cellElem
							' Edit mode counts only inside the active scroll region, so other
							' scroll regions still draw this element over the cell.
							Me.isActiveCellElemInEditMode = rowCell.IsInEditMode AndAlso LayoutUtility.IsElementInActiveScrollRegion(Me.activeCellElem)

							If Me.isActiveCellElemInEditMode Then
								' The detached in-edit cell is why CalculateActiveRegion checks
								' descendancy instead of relying on the link.
								cellElem.SetMergedCellElement(Nothing)
							End If
						End If

						' GetCellIfAllocated means a cell that was never allocated can count only
						' through its row being selected.
						If rowElem.Selected OrElse (Not rowCell Is Nothing AndAlso rowCell.Selected) Then
							Me.selectedCellsCount += 1
						End If
					End If
				End If
			End If
		Next i

		merged.ParentCollection.likelyCellElementIndex = likelyCellElemIndex

		Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender
		Me.cachedAppData = New AppearanceData
		' The selected flag is True only when every found cell is selected. With 3 cells and 3
		' selected, the whole element resolves as selected; with 2 of 3, it resolves as unselected
		' and CalculateSelectedRegion repaints those 2. With no cells, 0 = 0 also passes True, but
		' PositionSelf then disposes the element.
		merged.ResolveAppearance(Me.cachedAppData, requestedProps, _
			Me.selectedCellsCount = Me.CellElements.Count, ForceActive.None)
	End Sub

	Private Sub ResetCachedInfo()
		If Not Me.rowElementList Is Nothing Then
			Me.rowElementList.Clear()
		End If

		Me.ResetCellElemsList()
	End Sub

	''' <summary>
	''' For an editable check editor, clicks enter edit mode directly on the underlying cell's
	''' embeddable element, because this overlay would otherwise take the click.
	''' </summary>
	Friend Sub OnEmbeddableElementMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
		Dim mousePoint As Point = New Point(e.MouseArgs.X, e.MouseArgs.Y)

		If Me.ShouldMannuallyEnterEditMode(mousePoint) Then

			' User clicked on an embeddable element inside an merged cell element
			' that is actually contained in a cell element.

			Dim cellElem As CellUIElement = Me.GetCellElemFromPoint(mousePoint)
			Dim embeddableElem As EmbeddableUIElementBase = Nothing

			If Not cellElem Is Nothing Then
				embeddableElem = cellElem.FindEmbeddableUIElement(False)
			End If

			If Not embeddableElem Is Nothing AndAlso Not embeddableElem.Editor Is Nothing Then
				embeddableElem.Editor.EnterEditMode(embeddableElem)
			End If
		End If
	End Sub

	''' <summary>
	''' Copies the requested properties from cachedAppData into appData; because cachedAppData is
	''' swapped during DrawChildElements, callers during those passes receive the state appearance.
	''' </summary>
	Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		AppearanceData.Merge(appData, Me.cachedAppData, requestedProps)
	End Sub

	''' <summary>
	''' Pulls the clip in by one pixel where it lines up with the first row's top or the last row's
	''' bottom, so the row borders stay visible. For example, a clip at Y=100 with height 60, a
	''' first row at Y=100 and a last row ending at 160 becomes Y=101 with height 58.
	''' </summary>
	Private Shared Sub ExcludeHorizBorders( _
		ByRef mergedCellClipRect As Rectangle, _
		ByVal firstRowElem As RowUIElementBase, _
		ByVal lastRowElem As RowUIElementBase)
		If Not firstRowElem Is Nothing Then

			' If the top of the rect is same as the top of the first row elem, then make
			' the top border possible to be overlapped by the row's border.
			'
			If mergedCellClipRect.Y = firstRowElem.Rect.Y Then
				mergedCellClipRect.Y += 1
				mergedCellClipRect.Height -= 1
			End If

		End If

		If Not lastRowElem Is Nothing Then
			If mergedCellClipRect.Bottom = lastRowElem.Rect.Bottom Then
				mergedCellClipRect.Height -= 1
			End If

		End If
	End Sub

	''' <summary>
	''' Falls back to the full Rect when the row has no self clip.
	''' </summary>
	Private Function GetRowClipRect(ByVal rowElem As RowUIElementBase) As Rectangle
		Dim r As Rectangle = rowElem.ClipSelfRect
		If r.IsEmpty Then
			r = rowElem.Rect
		End If
		Return r
	End Function

	''' <summary>
	''' Returns False after disposing itself when no row elements or no cell elements are found;
	''' VerifyChildElements then stops.
	''' </summary>
	Private Function PositionSelf() As Boolean
		Dim col As UltraGridColumn = Me.Column
		Dim band As UltraGridBand = col.Band
		Dim firstRowElem As RowUIElementBase = Nothing
		Dim lastRowElem As RowUIElementBase = Nothing
		Dim firstCellElem As CellUIElement = Nothing

		Me.InitCellElemsList()

		If Me.RowElements.Count > 0 Then
			firstRowElem = CType(Me.rowElementList(0), RowUIElementBase)
			lastRowElem = CType(Me.rowElementList(Me.rowElementList.Count - 1), RowUIElementBase)
		End If

		If Me.CellElements.Count > 0 Then
			firstCellElem = CType(Me.cellElementList(0), CellUIElement)
		End If

		If Not firstCellElem Is Nothing AndAlso Not firstRowElem Is Nothing AndAlso Not lastRowElem Is Nothing Then
			Me.cellBorderStyle = firstCellElem.BorderStyle

			' X and Width come from the first cell element; Y and Height come from Initialize.
			Dim cellRect As Rectangle = firstCellElem.Rect
			cellRect.Y = Me.elemTop
			cellRect.Height = Me.elemHeight

			' Optimizations
			'
			' ----------------------------------------------------------------------------------
			Dim origRect As Rectangle = Me.Rect
			' Fast path: with the same size and column cache version, the existing children are
			' only shifted by Offset and stay valid. VisibleRect mode is excluded because
			' PositionChildElements then sizes the child from the clip rect, not just the size.
			If cellRect.Size = origRect.Size AndAlso _
				verifiedCellChildElementsCacheVersion = col.CellChildElementsCacheVersion AndAlso _
				MergedCellContentArea.VisibleRect <> col.MergedCellContentAreaResolved Then
				Me.Offset(cellRect.X - origRect.X, cellRect.Y - origRect.Y, True)
				Me.childElementsCollectionDirty = False
			Else
				verifiedCellChildElementsCacheVersion = col.CellChildElementsCacheVersion
				Me.Rect = cellRect
			End If
			' ----------------------------------------------------------------------------------

			' Now set the clip rect of the merged cell elem so we clip out the portion
			' between the first visibile and last visible row that is clipped out
			' if the rows are clipped partially.
			' 
			Dim elemClipRect As Rectangle = cellRect

			' Vertical clip example: a cellRect at Y=50 with H=200 and a first-row clip at Y=80
			' give Y=80 and height 170. A last-row clip ending at 220 then limits the height to
			' 220-80=140.
			Dim firstCellClipRect As Rectangle = Me.GetRowClipRect(firstRowElem)
			Dim firstClip As Integer = Math.Max(elemClipRect.Y, firstCellClipRect.Y)
			elemClipRect.Height += elemClipRect.Y - firstClip
			elemClipRect.Y = firstClip
			Dim lastCellClipRect As Rectangle = Me.GetRowClipRect(lastRowElem)
			elemClipRect.Height = Math.Min(elemClipRect.Height, lastCellClipRect.Bottom - elemClipRect.Y)

			' Now use the clip rect of the first cell element to clip the
			' merged cell element horizontally.
			' 
			Dim firstCellElemClipRect As Rectangle = firstCellElem.ClipSelfRect
			' Takes the horizontal extent from the first cell's own clip, so a cell scrolled
			' partly out of view clips the whole merged element the same way.
			If Not firstCellElemClipRect.IsEmpty Then
				elemClipRect.X = firstCellElemClipRect.X
				elemClipRect.Width = firstCellElemClipRect.Width
			End If

			Dim rowCellArea As RowCellAreaUIElementBase = firstCellElem.RowCellAreaElement

			' With fixed headers, the left edge is kept inside the row cell area's inner border.
			' For example, an inner X of 30 and a clip X of 20 give delta 10, so X becomes 30 and
			' Width shrinks by 10.
			If rowCellArea.usingFixedHeaders Then
				Dim rowCellAreaDelta As Integer = rowCellArea.RectInsideBorders.X - elemClipRect.X

				If rowCellAreaDelta > 0 Then
					elemClipRect.X += rowCellAreaDelta
					elemClipRect.Width -= rowCellAreaDelta
				End If
			End If

			Me.drawnBorderSides = Border3DSide.All
			If Not rowCellArea Is Nothing Then
				Dim useRowLayout As Boolean = band.UseRowLayoutResolved

				' Mergeable borders: without row layout, the left and right sides are dropped when
				' they sit one pixel inside the row area edges, and the top and bottom are pulled
				' in. With row layout, only the top is pulled in, and only when the first row's
				' top border overlaps the headers.
				If band.Layout.CanMergeAdjacentBorders(rowCellArea.BorderStyle, Me.cellBorderStyle) Then
					If Not useRowLayout Then
						Dim rowCellAreaRect As Rectangle = rowCellArea.Rect

						If cellRect.X = rowCellAreaRect.X + 1 Then
							Me.drawnBorderSides = Me.drawnBorderSides And Not Border3DSide.Left
						End If

						If elemClipRect.Right + 1 = rowCellAreaRect.Right Then
							Me.drawnBorderSides = Me.drawnBorderSides And Not Border3DSide.Right
						End If

						Me.ExcludeHorizBorders(elemClipRect, firstRowElem, lastRowElem)
					Else
						If firstRowElem.topBorderOverlappedWithHeaders Then
							Me.ExcludeHorizBorders(elemClipRect, firstRowElem, Nothing)
						End If
					End If

				Else

					' Non-mergeable borders: the top side is hidden when cell borders between rows
					' merge; a borderless cell inside a bordered row area still gets its top and
					' bottom pulled in.
					If Not useRowLayout AndAlso rowCellArea.mergeableCellBordersBetweenRows Then
						Me.drawnBorderSides = Me.drawnBorderSides And Not Border3DSide.Top
					ElseIf UIElementBorderStyle.None = Me.cellBorderStyle AndAlso UIElementBorderStyle.None <> rowCellArea.BorderStyle Then
						Me.ExcludeHorizBorders(elemClipRect, firstRowElem, lastRowElem)
					End If

				End If
			End If

			' The clip is stored only when it differs from the rect, so an empty selfClipRect
			' means the base behaviour applies.
			If cellRect <> elemClipRect Then
				Me.selfClipRect = elemClipRect
			Else
				Me.selfClipRect = Rectangle.Empty
			End If

			Return True
		Else
			If Not Me.Disposed Then
				Me.Dispose()
			End If

			Return False
		End If

	End Function

	''' <summary>
	''' Without includeEntireRowHeight, the rect grows one pixel onto the row edge on each side
	''' where the cell has no border. For a row spanning 10 to 40 and a borderless cell spanning 11
	''' to 39, the result spans 10 to 40. With the flag set, it always takes the full row height.
	''' </summary>
	Private Function GetCellRectHelper(ByVal cellElem As CellUIElement, ByVal includeEntireRowHeight As Boolean) As Rectangle
		Dim r As Rectangle = cellElem.Rect
		Dim rowRect As Rectangle = cellElem.RowCellAreaElement.Rect
		Dim cellBorderSides As Border3DSide = cellElem.BorderSides

		If Not includeEntireRowHeight Then
			If (cellBorderSides And Border3DSide.Top) = 0 AndAlso r.Y - 1 = rowRect.Y Then
				r.Y -= 1
				r.Height += 1
			End If

			If (cellBorderSides And Border3DSide.Bottom) = 0 AndAlso r.Bottom + 1 = rowRect.Bottom Then
				r.Height += 1
			End If
		Else
			r.Y = rowRect.Y
			r.Height = rowRect.Height
		End If

		Return r
	End Function

	''' <summary>
	''' Region property passes True so a region always exists; ThemedElementRegion passes False and
	''' may return Nothing when neither the self clip nor the base region applies.
	''' </summary>
	Private Function CreateRegion(ByVal forceCreation As Boolean) As Region
		Dim resultRegion As Region = If(Not selfClipRect.IsEmpty, New Region(Me.selfClipRect), MyBase.Region)

		' The in-edit cell's rect is cut out so this element leaves that area to the cell's own
		' editor.
		If Not Me.activeCellElem Is Nothing AndAlso Me.isActiveCellElemInEditMode Then
			If Nothing Is resultRegion Then
				resultRegion = New Region(MyBase.ClipRect)
			End If

			Dim excludeRect As Rectangle = Me.GetCellRectHelper(Me.activeCellElem, False)
			resultRegion.Exclude(excludeRect)
		Else
			If Nothing Is resultRegion Then
				If forceCreation Then
					resultRegion = New Region(MyBase.ClipRect)
				End If
			End If
		End If

		Return resultRegion
	End Function

	''' <summary>
	''' Focus goes to the active cell unless it is in edit mode; otherwise it goes to the active
	''' row, but only when the layout has no active cell. In every case, the element must be in the
	''' active scroll region.
	''' </summary>
	Private Function GetFocusRectHelper() As Rectangle
		Dim focusElem As UIElement = Nothing

		If Not Me.activeCellElem Is Nothing Then
			focusElem = If(Me.isActiveCellElemInEditMode, Nothing, _
				Me.activeCellElem)
		ElseIf Not Me.activeRowElem Is Nothing Then
			Dim band As UltraGridBand = If(Me.MergedCell IsNot Nothing, Me.MergedCell.Band, Nothing)
			Dim layout As UltraGridLayout = If(band IsNot Nothing, band.Layout, Nothing)

			If layout IsNot Nothing Then
				focusElem = If(layout.ActiveCell Is Nothing, Me.activeRowElem, Nothing)
			End If
		End If

		If Not focusElem Is Nothing AndAlso LayoutUtility.IsElementInActiveScrollRegion(Me) Then
			Return focusElem.RectInsideBorders
		End If

		Return Rectangle.Empty
	End Function

	''' <summary>
	''' Linear scan in row order; returns the first cell element whose Rect contains the point, or
	''' Nothing.
	''' </summary>
	Private Function GetCellElemFromPoint(ByVal point As Point) As CellUIElement
		If Not Me.cellElementList Is Nothing Then
			Dim i As Integer
			For i = 0 To Me.cellElementList.Count - 1
				Dim cellElem As CellUIElement = CType(Me.cellElementList(i), CellUIElement)

				If Not cellElem Is Nothing Then
					If cellElem.Rect.Contains(point) Then
						Return cellElem
					End If
				End If
			Next i
		End If

		Return Nothing
	End Function

	''' <summary>
	''' True only over a check editor that is not yet in edit mode and whose owner exists, is not
	''' read-only and is enabled for that cell.
	''' </summary>
	Private Function ShouldMannuallyEnterEditMode(ByVal point As Point) As Boolean
		Dim cellElem As CellUIElement = Me.GetCellElemFromPoint(point)

		Dim embeddableElem As EmbeddableUIElementBase = Nothing

		If Not cellElem Is Nothing Then
			embeddableElem = cellElem.FindEmbeddableUIElement(False)
		End If

		' UWG2645
		' Check that the Owner is not Nothing.
		'

		Return Not embeddableElem Is Nothing AndAlso TypeOf embeddableElem.Editor Is CheckEditor AndAlso _
			Not embeddableElem.Owner Is Nothing AndAlso _
			Not embeddableElem.IsInEditMode AndAlso _
			Not embeddableElem.Owner.IsReadOnly(embeddableElem.OwnerContext) AndAlso _
			embeddableElem.Owner.IsEnabled(embeddableElem.OwnerContext)
	End Function

	''' <summary>
	''' Builds a region only for a partial selection, meaning at least one but fewer than all cells;
	''' a full selection is already covered by the cached appearance. excludeActiveItem skips cells
	''' in the active row element.
	''' </summary>
	Private Function CalculateSelectedRegion(ByVal excludeActiveItem As Boolean) As Region
		Dim selectedCellsRegion As Region = Nothing

		If Me.selectedCellsCount > 0 AndAlso Me.selectedCellsCount < Me.cellElementList.Count Then
			Dim col As UltraGridColumn = Me.Column
			Dim i As Integer
			For i = 0 To Me.cellElementList.Count - 1
				Dim cellElem As CellUIElement = CType(Me.cellElementList(i), CellUIElement)
				Dim cellRow As UltraGridRow = cellElem.Row

				If Nothing Is Me.activeRowElem OrElse Not excludeActiveItem OrElse Not Object.ReferenceEquals(cellRow, Me.activeRowElem.Row) Then
					If Nothing Is selectedCellsRegion Then
						selectedCellsRegion = New Region(Rectangle.Empty)
					End If

					Dim rowCell As UltraGridCell = If(cellRow IsNot Nothing, cellRow.GetCellIfAllocated(col), Nothing)

					If Not rowCell Is Nothing AndAlso rowCell.Selected Then
						' A selected cell uses its own rect, widened onto borderless edges; a
						' selected row uses the full row height.
						selectedCellsRegion.Union(Me.GetCellRectHelper(cellElem, False))
					ElseIf Not cellRow Is Nothing AndAlso cellRow.Selected Then
						selectedCellsRegion.Union(Me.GetCellRectHelper(cellElem, True))
					End If
				End If
			Next i
		End If

		Return selectedCellsRegion
	End Function

	''' <summary>
	''' Covers the active cell's rect, or else every linked cell inside the active row element at
	''' full row height.
	''' </summary>
	Friend Function CalculateActiveRegion() As Region
		Dim selectedCellsRegion As Region = Nothing

		If Not Me.activeCellElem Is Nothing OrElse Not Me.activeRowElem Is Nothing Then
			selectedCellsRegion = New Region(Rectangle.Empty)

			If Not Me.activeCellElem Is Nothing Then
				selectedCellsRegion.Union(Me.GetCellRectHelper(Me.activeCellElem, False))
			ElseIf Not Me.activeRowElem Is Nothing Then
				Dim i As Integer
				For i = 0 To Me.cellElementList.Count - 1
					Dim cellElem As CellUIElement = CType(Me.cellElementList(i), CellUIElement)

					' The merged cell elements can be detached from cell UI elements that
					' are in the edit mode.
					'
					If Not Me.activeRowElem Is Nothing AndAlso Not cellElem Is Nothing AndAlso cellElem.IsDescendantOf(Me.activeRowElem) Then
						selectedCellsRegion.Union(Me.GetCellRectHelper(cellElem, True))
					End If
				Next i
			End If
		End If

		Return selectedCellsRegion
	End Function

#End Region ' Private/Internal methods

#Region "Protected UIElement overrides"

	Public Overrides ReadOnly Property BorderStyle() As Win.UIElementBorderStyle
		Get
			Return Me.Column.Band.BorderStyleCellResolved
		End Get
	End Property

	Public Overrides ReadOnly Property BorderSides() As Border3DSide
		Get
			Return Me.drawnBorderSides
		End Get
	End Property

	Protected Overrides ReadOnly Property ClipSelf() As Boolean
		' If we are clipping the self (or clip rect) then don't base it on
		' self clipping of the child cell elements.
		'
		Get
			Return Not selfClipRect.IsEmpty OrElse (Not Me.activeCellElem Is Nothing AndAlso Me.isActiveCellElemInEditMode)
		End Get
	End Property

	Public Overrides ReadOnly Property Region() As Region
		Get
			Return Me.CreateRegion(True)
		End Get
	End Property

	Public Overrides ReadOnly Property ThemedElementRegion() As Region
		Get
			Return Me.CreateRegion(False)
		End Get
	End Property

	Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
		Get
			Return Not Me.GetFocusRectHelper.IsEmpty()
		End Get
	End Property

	Protected Overrides Sub InitAppearance(ByRef appData As Win.AppearanceData, ByRef requestedProps As Win.AppearancePropFlags)
		Me.ResolveAppearance(appData, requestedProps)
	End Sub

	''' <summary>
	''' Cell and row contexts resolve to the start row's cell and row, whichever spanned row is
	''' actually under the point.
	''' </summary>
	Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
		If GetType(UltraGridCell) Is type Then
			Return Me.Cell
		End If

		If GetType(UltraGridRow) Is type Then
			Return Me.Row
		End If

		Return MyBase.GetContext(type, checkParentElementContexts)
	End Function

	''' <summary>
	''' Answers for a whole merged run: returns itself when every context is a row, or a cell whose
	''' row is merged with the start row. Any other context type fails the check; Nothing contexts
	''' fall through to the base.
	''' </summary>
	Public Overrides Function GetDescendant(ByVal type As System.Type, ByVal contexts() As Object) As UIElement
		If Not contexts Is Nothing AndAlso UIElement.IsContextOfType(Me, type) Then
			Dim allOk As Boolean = True
			Dim i As Integer = 0
			Do While allOk AndAlso i < contexts.Length
				Dim contextRow As UltraGridRow = _
					If(TypeOf contexts(i) Is UltraGridRow, DirectCast(contexts(i), UltraGridRow), _
						If(TypeOf contexts(i) Is UltraGridCell, DirectCast(contexts(i), UltraGridCell).Row, _
							Nothing))

				allOk = Not contextRow Is Nothing AndAlso Me.Column.AreCellsMerged(Me.Row, contextRow)
				i += 1
			Loop

			If allOk Then
				Return Me
			End If
		End If

		Return MyBase.GetDescendant(type, contexts)
	End Function

	''' <summary>
	''' Mouse down, up and move are declined so they reach the underlying cells, except over an
	''' editable check editor.
	''' </summary>
	Protected Overrides Function WantsInputNotification(ByVal inputType As UIElementInputType, ByVal point As Point) As Boolean
		If Me.ShouldMannuallyEnterEditMode(point) Then
			Return True
		End If

		Return inputType <> UIElementInputType.MouseDown AndAlso _
			inputType <> UIElementInputType.MouseUp AndAlso _
			inputType <> UIElementInputType.MouseMove
	End Function

	''' <summary>
	''' With a self clip, hit testing uses only that rect and ignores ignoreClipping.
	''' </summary>
	Public Overrides Function Contains(ByVal point As Point, ByVal ignoreClipping As Boolean) As Boolean
		If Not selfClipRect.IsEmpty Then
			Return selfClipRect.Contains(point)
		End If

		Return MyBase.Contains(point, ignoreClipping)
	End Function

	Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)

		' Since we are not creating a merged cell per row unless one cell is selected
		' or active, don't draw the background from this element and let the row and
		' cell draw all the background and data.

	End Sub

	Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
		' When cells of the merged cell are selected or active, the child elements
		' are drawn again with the selected and active appearances clipped to
		' the selected and active portions.
		'
		Dim merged As MergedCell = Me.MergedCell
		' First the children are drawn with both state regions excluded; then each region is
		' redrawn with its state appearance.
		Dim selectedCellsRegion As Region = If(Not merged Is Nothing, Me.CalculateSelectedRegion(True), Nothing)
		Dim activeRegion As Region = If(Not merged Is Nothing, Me.CalculateActiveRegion(), Nothing)

		If selectedCellsRegion Is Nothing AndAlso activeRegion Is Nothing Then
			MyBase.DrawChildElements(drawParams)
		Else
			' Graphics.Clip returns a copy, which is why origClip is disposed after it is
			' restored.
			Dim origClip As System.Drawing.Region = drawParams.Graphics.Clip
			Dim origAppData As AppearanceData = Me.cachedAppData
			Try
				If Not selectedCellsRegion Is Nothing Then
					drawParams.Graphics.ExcludeClip(selectedCellsRegion)
				End If

				If Not activeRegion Is Nothing Then
					drawParams.Graphics.ExcludeClip(activeRegion)
				End If

				MyBase.DrawChildElements(drawParams)

				' Now draw the selected and active portions.
				'
				Dim i As Integer
				' Pass 0 draws the active region and pass 1 the selected region, so the selected
				' appearance is painted last.
				For i = 0 To 1
					Dim isActive As Boolean = 0 = i, isSelected As Boolean = 1 = i
					Dim stateRegion As Region = Nothing

					If isSelected Then
						stateRegion = selectedCellsRegion
					ElseIf isActive Then
						stateRegion = activeRegion
					End If

					If Not stateRegion Is Nothing Then
						Dim appData As New AppearanceData
						Dim reqProps As AppearancePropFlags = _
							AppearancePropFlags.ForeColor Or _
							AppearancePropFlags.BackColor Or _
							AppearancePropFlags.BorderColor
						merged.ResolveAppearance(appData, reqProps, isSelected, _
							If(isActive, If(Not Me.activeCellElem Is Nothing, ForceActive.ForceYes, ForceActive.RowCell), ForceActive.None))
						reqProps = reqProps Xor (AppearancePropFlags.ForeColor Or AppearancePropFlags.BackColor Or _
							AppearancePropFlags.BorderColor)

						AppearanceData.Merge(appData, drawParams.AppearanceData, reqProps)

						' The state appearance becomes both the draw appearance and cachedAppData
						' for the rest of this pass; the Finally block restores the original.
						drawParams.AppearanceData = appData
						Me.cachedAppData = appData

						' Keeps the state repaint within the original clip, or within this
						' element's own region when there was none.
						If Not origClip Is Nothing Then
							stateRegion.Intersect(origClip)
						Else
							Using clipRegion As Region = Me.CreateRegion(True)
								stateRegion.Intersect(clipRegion)
							End Using
						End If

						drawParams.Graphics.Clip = stateRegion
						MyBase.DrawChildElements(drawParams)
					End If
				Next i

			Finally
				' Restore the cached appearance data.
				Me.cachedAppData = origAppData

				' ------------------------------------------------------------
				' Restore the original clip region.
				drawParams.Graphics.Clip = origClip

				If Not origClip Is Nothing Then
					origClip.Dispose()
				End If
				' ------------------------------------------------------------

				If Not selectedCellsRegion Is Nothing Then
					selectedCellsRegion.Dispose()
				End If

				If Not activeRegion Is Nothing Then
					activeRegion.Dispose()
				End If
			End Try
		End If
	End Sub

	Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)

		' Since we are not creating a merged cell per row unless one cell is selected
		' or active, don't draw the background from this element and let the row and
		' cell draw all the background and data.

	End Sub

	Protected Overrides Function IntersectInvalidRect(ByVal invalidRect As Rectangle) As Rectangle
		If Not Me.selfClipRect.IsEmpty Then
			Return Rectangle.Intersect(invalidRect, Me.selfClipRect)
		End If

		Return MyBase.IntersectInvalidRect(invalidRect)
	End Function

	''' <summary>
	''' When PositionSelf fails, the element has already disposed itself, so base verification is
	''' skipped.
	''' </summary>
	Protected Overrides Sub VerifyChildElements(ByVal controlElement As ControlUIElementBase, ByVal recursive As Boolean)
		If Me.childElementsCollectionDirty Then
			If Not Me.PositionSelf() Then
				Return
			End If
		End If

		MyBase.VerifyChildElements(controlElement, recursive)
	End Sub

	Protected Overrides Sub PositionChildElements()
		' Create an embeddable element to display the value even if no cell
		' element is in edit mode.
		'
		' ----------------------------------------------------------------------------------
		Dim embeddableElem As EmbeddableUIElementBase = _
			CellUIElementBase.FindEmbeddableUIElement(Me.childElementsCollection, True)

		Dim col As UltraGridColumn = Me.Column
		Dim cellRow As UltraGridRow = Me.Row
		Dim ede As EmbeddableEditorBase = col.GetEditor(cellRow)
		' Image values are shown with the layout's image renderer when the column's editor is not
		' an image renderer.
		Dim cellValue As Object = If(col.ShouldCheckForImageCellValue, cellRow.GetCellValue(col), Nothing)
		If TypeOf cellValue Is System.Drawing.Image AndAlso Not TypeOf ede Is EmbeddableImageRenderer Then
			ede = cellRow.Layout.ImageRenderer
		End If

		' Passing the existing embeddable element lets the editor reuse it instead of creating a
		' new one each time.
		embeddableElem = ede.GetEmbeddableElement(Me, col.EditorOwnerInfo, Me, False, False, False, False, _
			embeddableElem)
		' ----------------------------------------------------------------------------------

		' UWG2595
		' Use RectInsideBorders in order not to overlap the band header and the first row.

		Dim elemRect As Rectangle = Me.RectInsideBorders

		' BR02949
		' Limit it to the visible rect.
		'
		If MergedCellContentArea.VisibleRect = col.MergedCellContentAreaResolved Then
			' In VisibleRect mode, the child is limited to the self clip, but at least as tall as
			' the first cell, so a thin visible slice still fits one cell's content.
			If Not Me.selfClipRect.IsEmpty Then
				Dim concatClipElem As Rectangle = Me.selfClipRect
				Dim cellElems As ArrayList = Me.CellElements
				Dim cellElem As CellUIElementBase

				If Not cellElems Is Nothing AndAlso cellElems.Count > 0 Then
					cellElem = TryCast(cellElems(0), CellUIElementBase)
					If Not cellElem Is Nothing Then
						concatClipElem.Height = Math.Max(concatClipElem.Height, cellElem.Rect.Height)
					End If
				End If

				' Intersects the inside-border rect with that clip vertically.
				Dim clippedTop As Integer = Math.Max(elemRect.Y, concatClipElem.Y)
				Dim clippedBottom As Integer = Math.Min(elemRect.Bottom, concatClipElem.Bottom)

				elemRect.Y = clippedTop
				elemRect.Height = clippedBottom - clippedTop
			End If

			' Keep the data area from using the scroll window so the partially
			' drawn merged cell doesn't leave artifacts.
			Dim dataAreaElem As DataAreaUIElement = CType(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
			If Not dataAreaElem Is Nothing Then
				dataAreaElem.dontUseUseScrollWindow = True
			End If
		End If

		' The embeddable element is always the only child.
		embeddableElem.Rect = elemRect
		Me.ChildElements.Clear()
		Me.ChildElements.Add(embeddableElem)
	End Sub

	Protected Overrides Sub DrawFocus(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		Dim focusRect As Rectangle = Me.GetFocusRectHelper()
		If Not focusRect.IsEmpty() Then
			drawParams.DrawFocusRectangle(focusRect)
		End If
	End Sub

	''' <summary>
	''' Moving selfClipRect along with Rect keeps the fast path in PositionSelf consistent.
	''' </summary>
	Public Overrides Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal recursive As Boolean)
		If Not Me.selfClipRect.IsEmpty Then
			Me.selfClipRect.Offset(deltaX, deltaY)
		End If

		MyBase.Offset(deltaX, deltaY, recursive)
	End Sub

#End Region ' Protected UIElement overrides

End Class

#End Region ' MergedCellUIElement class
