Imports System.Security.Permissions
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout

''' <summary>
''' Base for the grid's cell elements: places the editor or text, merges borders, clips, and
''' handles clicks, tooltips and mouse resizing.
''' </summary>
Public MustInherit Class CellUIElementBase
	Inherits AdjustableUIElement

#Region "Private Vars"

	' Cache version of the cell child elements
	Private cellChildElementsCacheVersion As Integer = 0

	Friend hasAlreadyShownTheToolTipSinceMouseHover As Boolean = False

	' Flags to track if the cell is moused over or not
	Friend isMouseOverCell As Boolean = False
	''' <summary>
	''' Set only when this element called Show on the grid's tooltip tool. OnMouseLeave reads it
	''' to decide whether to hide the tip.
	''' </summary>
	Friend showingToolTip As Boolean = False

	''' <summary>
	''' Set in GetEmbeddableEditorElementHelper. The hover logic reads it to allow a tip for
	''' cells with no text element.
	''' </summary>
	Friend cellDisplayStyle As CellDisplayStyle = CellDisplayStyle.Default

	Friend borderStyleValue As UIElementBorderStyle = UIElementBorderStyle.None

	' Not read-only so MemberwiseClone will copy it to the cloned element.
	Private borderSidesValue As Border3DSide = Border3DSide.All

	' Cache the embeddable editor for when we are in edit mode.
	Friend embeddableEditorLastUsed As EmbeddableEditorBase = Nothing

	' Used by all sub classes that support optional clipping
	Private clipSelfRectValue As Rectangle = Rectangle.Empty

	''' <summary>
	''' Nothing means the row comes from the parent element's context.
	''' </summary>
	Private rowMember As UltraGridRow = Nothing
	Private columnMember As UltraGridColumn = Nothing

	Friend nextCellHidden As Boolean = False

	' Keep track of whether the span cursor was shown last so we don't
	' worry about generating keystrokes when the cursor didn't change when
	' the modifier is entered/exited.
	Private wasShowingSpanCursor As Boolean = False

#End Region ' Private Vars

#Region "Constructors"

	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent, True, True)
	End Sub

	Public Sub New(ByVal parent As UIElement, ByVal column As UltraGridColumn)
		Me.New(parent)
		Me.InitializeCell(column, Nothing)
	End Sub

	Friend Sub InitializeCell(ByVal column As UltraGridColumn, ByVal row As UltraGridRow)
		' Set the column as the primary context of the cell ui elements so the
		' current appearance can be resolved correctly for a hidden cell child
		' ui elements based on the column.
		'
		Me.PrimaryContext = column

		' Initialize the row and column passed in.
		'
		Me.rowMember = row
		Me.columnMember = column

		' Clear the ClipSelfRect if the cell is being initialized to avoid
		' carrying over the ClipSelfRect to the next record in the datasource.
		Me.clipSelfRectValue = Rectangle.Empty

	End Sub

#End Region ' End Constructors

#Region "Properties"

	' Tells the children elements whether the DirtyCellElements method needs
	' to be called during PositionChildElements
	Friend ReadOnly Property VerifiedCellChildElementsCacheVersion() As Integer
		Get
			' Taken from the column at the start of each PositionChildElements. A child sees
			' whether its cell's cache is out of date by comparing the two versions.
			Return Me.cellChildElementsCacheVersion
		End Get
	End Property

	Public ReadOnly Property Row() As UltraGridRow
		Get
			' check row member first
			If Not (Me.rowMember Is Nothing) Then
				Return Me.rowMember
			End If

			' With no row set, as after the public constructor, the row comes from the parent
			' element's context.
			Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
		End Get
	End Property

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			' Just return the column member
			Return Me.columnMember
		End Get
	End Property

	Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
		Get
			Dim currentRow As UltraGridRow = Me.Row

			If Not currentRow.IsActiveRowInternal Then
				Return False
			End If

			Dim c As UltraGridCell = currentRow.GetCellIfAllocated(Me.Column)

			If c Is Nothing OrElse Not c.IsActiveCell Then
				Return False
			End If

			' A column may not be explicitly specified as a style button and yet the
			' cell may be a button cell (for check box column).
			'
			If Me.Column.IsColumnStyleButton(currentRow) Then
				Return False
			End If

			Dim vl As IValueList = c.ValueListResolved
			If c.IsInEditMode Then
				' In edit mode the focus rect is drawn only for a check editor, or for a
				' DropDownList cell whose value list exists and is closed.
				If c.StyleResolved <> ColumnStyle.DropDownList OrElse vl Is Nothing OrElse vl.IsDroppedDown Then
					If Not TypeOf c.EditorResolved Is CheckEditor Then
						Return False
					End If
				End If
			End If

			' Don't draw the focus rects if we are in a different scroll region.
			'
			Dim rsr As RowScrollRegion = TryCast(Me.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
			Dim csr As ColScrollRegion = TryCast(Me.GetContext(GetType(ColScrollRegion)), ColScrollRegion)

			' Only the view in the active row and column scroll regions draws the focus rect,
			' so a split view shows a single one.
			Return rsr Is c.Layout.Grid.ActiveRowScrollRegion AndAlso csr Is c.Layout.Grid.ActiveColScrollRegion
		End Get
	End Property

	' Tells whether this element has a cell
	' which is the case for data elements only
	Public ReadOnly Property HasCell() As Boolean
		Get
			Return Me.Row.HasCell(Me.Column)
		End Get
	End Property

	Public ReadOnly Property Cell() As UltraGridCell
		Get
			' Any exception from the lookup gives Nothing. Callers must allow for a missing
			' cell.
			Try
				Return Me.Row.Cells(Me.Column)
			Catch
				Return Nothing
			End Try

		End Get
	End Property

#End Region ' Properties

#Region "Base Overrides"

	Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
		' check if the cell is of the required type
		If UIElement.IsContextOfType(Me.Cell, type) Then
			Return Me.Cell
		End If

		' ask the base class to check its own contexts
		Return MyBase.GetContext(type, checkParentElementContexts)
	End Function

	' Don't look past this row's cells
	Protected Overrides Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts() As Object) As Boolean

		' if we are looking past our row's cells stop the descendent search
		' at this cell
		If Not contexts Is Nothing Then
			Dim currentRow As UltraGridRow = Me.Row
			Dim currentColumn As UltraGridColumn = Me.Column

			Dim o As Object

			Dim i As Integer

			For i = 0 To contexts.Length - 1

				o = contexts(i)

				If Not o Is Nothing Then

					' The first cell or column context decides the search. A cell of another
					' row or column stops it, and later contexts are not checked.
					If TypeOf o Is UltraGridCell Then
						Dim contextCell As UltraGridCell = CType(o, UltraGridCell)

						If contextCell.Row Is currentRow AndAlso contextCell.Column Is currentColumn Then
							' this element is the cell we are looking for
							Return True
						End If

						' return false to stop the descendent search
						Return False
					End If

					If TypeOf o Is UltraGridColumn Then
						' return the results of the search based on 
						' whether this element is the column we are looking for
						Return currentColumn Is CType(o, UltraGridColumn)
					End If
				End If

			Next
		End If

		' Without a cell or column context the search continues past this element.
		Return True

	End Function

	Friend Function FindEmbeddableUIElement() As EmbeddableUIElementBase
		Return Me.FindEmbeddableUIElement(False)
	End Function

	Friend Function FindEmbeddableUIElement(ByVal extract As Boolean) As EmbeddableUIElementBase
		Return CellUIElementBase.FindEmbeddableUIElement(Me.childElementsCollection, extract)
	End Function

	Friend Shared Function FindEmbeddableUIElement(ByVal childElementsCollection As UIElementsCollection, ByVal extract As Boolean) As EmbeddableUIElementBase
		Dim euie As EmbeddableUIElementBase
		Dim i As Integer
		Dim count As Integer

		If Not childElementsCollection Is Nothing Then
			count = childElementsCollection.Count

			' Only the first editor element in the collection is returned or extracted.
			For i = 0 To count - 1
				euie = TryCast(childElementsCollection(i), EmbeddableUIElementBase)

				If Not euie Is Nothing Then

					If extract Then
						' When extracting, a lone child empties the collection. With more
						' children, only the slot is set to Nothing, so the other children
						' keep their indices. The caller then holds the extracted element.
						If count = 1 Then
							childElementsCollection.Clear()
						Else
							childElementsCollection(i) = Nothing
						End If
					End If

					Return euie
				End If
			Next

		End If

		Return Nothing
	End Function

	Friend ReadOnly Property ClipSelfRect() As Rectangle
		Get
			Return Me.clipSelfRectValue
		End Get
	End Property

	' Adjust the clip self rect member when the element is offset
	Public Overrides Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal recursive As Boolean)
		If Not Me.clipSelfRectValue.IsEmpty Then
			' An empty rect must stay untouched: offsetting Rectangle.Empty by (5, 3) gives
			' (5, 3, 0, 0), which is no longer IsEmpty and would turn on self-clipping with a
			' zero-size area.
			Me.clipSelfRectValue.Offset(deltaX, deltaY)
		End If

		MyBase.Offset(deltaX, deltaY, recursive)

	End Sub


	Friend Sub OnEmbeddableElementMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
		' Do not invoke any cell related stuff at design-time.
		'
		If Me.RowLayoutDesignerElement Then
			Return
		End If

		Dim currentCell As UltraGridCell = Me.Cell
		Dim col As UltraGridColumn = Me.Column
		Dim currentRow As UltraGridRow = Me.Row

		If currentRow Is Nothing OrElse col Is Nothing OrElse currentCell Is Nothing Then
			Return
		End If

		' we will handle all button messages ourselves since the borders are in our element
		' and the embeddable element is conceptually a detail of the cell
		If e.MouseArgs.Button = MouseButtons.Left Then
			' If the ctrl key is down, then leave the click alone.
			' 
			If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
				Return
			End If

			' A left click enters edit mode either on an editor drop-down button or when the
			' click action is an edit action. The message is eaten only if edit mode could be
			' entered.
			If (e.IsButton AndAlso Not currentCell.EditorResolved Is Nothing AndAlso currentCell.EditorResolved.SupportsDropDown) OrElse currentCell.CellClickActionResolved = CellClickAction.Edit OrElse currentCell.CellClickActionResolved = CellClickAction.EditAndSelectText Then
				If Not currentCell.IsInEditMode Then
					' Before putting the cell into the edit mode, check if the cell can be
					' put into edit mode.
					'
					If currentCell.CanEnterEditMode Then
						currentCell.SetFocusAndActivate(True, True)

						Me.EnsureEditControlFocused()

						e.EatMessage = True
					End If
				Else
					' Clicks on a cell already in edit mode go to the editor and are not
					' passed on.
					e.EatMessage = True
				End If
			End If
		Else
			Dim activeCell As UltraGridCell = Me.Column.Layout.ActiveCell

			' Non-left clicks on the cell being edited just refocus the editor.
			If activeCell Is currentCell AndAlso currentCell.IsInEditMode Then
				Me.EnsureEditControlFocused()
				e.EatMessage = True
				Return
			End If

			' exit edit mode on the active cell
			If Not activeCell Is Nothing Then
				activeCell.ExitEditMode()
			End If

			' and let the parent element handle the mouse down events
			' (activate, move focus, etc.)
			If activeCell Is Nothing OrElse Not activeCell.IsInEditMode Then
				' The parent gets the click only if no cell is left in edit mode after the
				' exit request.
				e.NotifyParentElement = True
			End If
		End If
	End Sub

	' Shared method since it doesn't directly affect
	' the state of this instance
	'
	Friend Shared Sub PositionImageElement(ByVal image As Image, ByVal imageElem As ImageUIElement, ByVal workRect As Rectangle, ByVal hAlign As HAlign, ByVal vAlign As VAlign)

		Dim imageSize As Size = image.Size

		' A zero-size image would make the scale factors below divide by zero, so nothing is
		' positioned.
		If imageSize.Height <= 0 OrElse imageSize.Width <= 0 Then
			Exit Sub
		End If

		If workRect.Height <= 0 OrElse workRect.Width <= 0 Then
			Exit Sub
		End If

		' implement automatic scaling here...
		'
		If workRect.Height > 4 AndAlso workRect.Width > 4 Then
			' The one-pixel margin is taken only when both sides exceed 4, so small cells keep
			' their full area.
			workRect.Inflate(-1, -1)
		End If

		Dim hScaleFactor As Double, vScaleFactor As Double

		hScaleFactor = workRect.Width / CDbl(imageSize.Width)
		vScaleFactor = workRect.Height / CDbl(imageSize.Height)

		' use the smaller of the two factors to preserve aspect ratio
		Dim scaleFactor As Double = Math.Min(hScaleFactor, vScaleFactor)

		' only scale the image if it won't fit in the available space for display
		If scaleFactor < 1 Then
			' Images are only ever shrunk, never enlarged. Example: a 64x32 image in a 30x30
			' area gives factors 0.47 and 0.94. The smaller one yields 30x15. Each side is
			' floored but never below 1.
			imageSize.Width = Math.Max(1, CInt(Math.Floor(scaleFactor * imageSize.Width)))
			imageSize.Height = Math.Max(1, CInt(Math.Floor(scaleFactor * imageSize.Height)))
		End If

		' build the image rect
		Dim imageRect As Rectangle = New Rectangle(workRect.Location, imageSize)

		' adjust the image rect for alignment
		If hAlign = HAlign.Default Then
			hAlign = HAlign.Center
		End If
		If vAlign = VAlign.Default Then
			vAlign = VAlign.Middle
		End If

		DrawUtility.AdjustHAlign(hAlign, imageRect, workRect)
		DrawUtility.AdjustVAlign(vAlign, imageRect, workRect)

		' set the pics prop
		imageElem.Image = image

		' turn on stretching
		imageElem.Scaled = True

		' set the rect
		imageElem.Rect = imageRect


	End Sub


#Region "Region"

	' Return true if the clip rect is not empty
	Protected Overrides ReadOnly Property ClipSelf() As Boolean
		Get
			Return Not Me.clipSelfRectValue.IsEmpty
		End Get
	End Property

	' Return a region based on the clip rect if necessary
	Public Overrides ReadOnly Property Region() As System.Drawing.Region
		Get
			If Me.clipSelfRectValue.IsEmpty Then
				Return MyBase.Region
			End If

			' A new Region is built on each access from the clip rect.
			Return New System.Drawing.Region(Me.clipSelfRectValue)
		End Get
	End Property


	' Return the intersection of the invalidRect passed in and the clip self rect
	Protected Overrides Function IntersectInvalidRect(ByVal invalidRect As Rectangle) As Rectangle
		If Not Me.clipSelfRectValue.IsEmpty Then
			Return Rectangle.Intersect(invalidRect, Me.clipSelfRectValue)
		End If

		Return MyBase.IntersectInvalidRect(invalidRect)
	End Function

	Public Overrides Function Contains(ByVal point As System.Drawing.Point, ByVal ignoreClipping As Boolean) As Boolean

		' Make sure the element contains the point and the point is also inside the clipself rectangle.
		If Not Me.clipSelfRectValue.IsEmpty AndAlso Not Me.clipSelfRectValue.Contains(point) Then
			' Points outside the clip rect miss the element even when ignoreClipping is True.
			Return False
		End If

		Return MyBase.Contains(point, ignoreClipping)
	End Function

	Friend Sub InternalSetClipSelfRegion(ByVal clipSelfRect As Rectangle)
		Me.clipSelfRectValue = clipSelfRect
	End Sub

#End Region ' Region

#End Region ' Base Overrides

#Region "Virtual Overrides"

	''' <summary>
	''' Subclasses position children using the row and column regions resolved by
	''' PositionChildElements.
	''' </summary>
	Friend MustOverride Sub PositionChildElementsHelper(ByVal column As UltraGridColumn, ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)

	Protected Overrides Sub PositionChildElements()
		Dim col As UltraGridColumn = Me.Column
		Dim currentRow As UltraGridRow = Me.Row

		' Save the cache version in a member variable
		Me.cellChildElementsCacheVersion = col.CellChildElementsCacheVersion

		Dim csr As ColScrollRegion = Nothing
		Dim rsr As RowScrollRegion = Nothing

		' Get the row/col region otherwise the region call will
		' return the active regions which may not be correct.
		'
		Dim crue As RowColRegionIntersectionUIElement = CType(Me.Parent.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

		If Not crue Is Nothing Then
			rsr = crue.RowScrollRegion

			csr = crue.ColScrollRegion
		Else
			rsr = CType(Me.Parent.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
			csr = CType(Me.Parent.GetContext(GetType(ColScrollRegion)), ColScrollRegion)
		End If

		' CalcBorderSides sets the border style and sides and can clear the clip rect. It must
		' run before the subclass positions the children.
		Me.CalcBorderSides(csr)

		Me.PositionChildElementsHelper(col, currentRow, rsr, csr)
	End Sub

	' When borders are merged, we don't need to draw a border on one element of the pair.
	'
	Private Sub CalcBorderSides(ByVal csr As ColScrollRegion)
		' Sides are recomputed from All on each pass. This makes each Xor below remove a side
		' exactly once and never add one back.
		Me.borderSidesValue = Border3DSide.All

		Dim currentColumn As UltraGridColumn = Me.Column
		Dim rcae As RowCellAreaUIElementBase = Me.RowCellAreaElement
		Me.borderStyleValue = rcae.cellBorderStyle

		' A clip rect set earlier is kept only for fixed headers outside row layout. Otherwise
		' it is reset here on every positioning.
		If Not rcae.usingFixedHeaders OrElse currentColumn.Band.UseRowLayoutResolved Then
			Me.clipSelfRectValue = Rectangle.Empty
		End If

		' Borders are merged only when cells touch, that is, with zero cell spacing.
		If 0 = rcae.cellSpacingResolved Then
			Dim currentBand As UltraGridBand = currentColumn.Band
			Dim gridLayout As UltraGridLayout = currentBand.Layout

			If gridLayout.CanMergeAdjacentBorders(Me.borderStyleValue) Then
				' In row layout the cell keeps all four sides.
				If currentBand.UseRowLayoutResolved Then
					Return
				End If

				' Check that the border styles can be merged before
				' trying to remove a side.
				If gridLayout.CanMergeAdjacentBorders(rcae.BorderStyle) Then
					Dim readerElemRect As Rectangle = rcae.Rect
					Dim thisRect As Rectangle = Me.Rect

					' A cell edge exactly one pixel inside the row cell area's edge shares
					' that border line. Example: area top 10 and cell top 11 removes the
					' cell's top side.
					If readerElemRect.Top + 1 = thisRect.Top Then ' remove top lines
						Me.borderSidesValue = Me.borderSidesValue Xor Border3DSide.Top
					End If

					If readerElemRect.Bottom - 1 = thisRect.Bottom Then ' remove bottom lines
						Me.borderSidesValue = Me.borderSidesValue Xor Border3DSide.Bottom
					End If

					If readerElemRect.Left + 1 = thisRect.Left Then ' remove left lines
						Me.borderSidesValue = Me.borderSidesValue Xor Border3DSide.Left
					End If

					If readerElemRect.Right - 1 = thisRect.Right Then ' remove right lines
						Me.borderSidesValue = Me.borderSidesValue Xor Border3DSide.Right
					End If
				End If

			End If
		End If
	End Sub

	Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
		Get
			Return Me.borderStyleValue
		End Get
	End Property


	' The same method is used for the data and card versions of the cell.
	Friend Function GetEmbeddableEditorElementHelper(ByVal column As UltraGridColumn, ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal cell As UltraGridCell, ByVal embeddableUIElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
		Dim gridLayout As UltraGridLayout = row.Layout
		Dim gridBase As UltraGridBase = gridLayout.Grid
		Dim isUltraGrid As Boolean = TypeOf gridBase Is UltraGrid

		Dim isActiveCell As Boolean = Not cell Is Nothing AndAlso cell.IsActiveCell

		Dim gridActiveRowScrollRegion As RowScrollRegion = gridLayout.ActiveRowScrollRegion
		Dim gridActiveColScrollRegion As ColScrollRegion = gridLayout.ActiveColScrollRegion


		' Filter row cells always display the full editor
		'
		If Not row.IsFilterRow Then
			' Filter rows ignore the column's display style.
			Me.cellDisplayStyle = column.GetCellDisplayStyleResolved(cell)
		Else
			Me.cellDisplayStyle = CellDisplayStyle.FullEditorDisplay
		End If

		' Unless the style is FullEditorDisplay, an editor element is built only for a cell
		' that is in edit mode or about to enter it, and only in the active row and column
		' scroll regions. Every other case returns Nothing.
		If CellDisplayStyle.FullEditorDisplay <> Me.cellDisplayStyle AndAlso (cell Is Nothing OrElse (Not cell.IsInEditMode AndAlso Not cell Is gridLayout.CellGoingIntoEditMode _
		  OrElse rsr IsNot gridActiveRowScrollRegion _
		  OrElse csr IsNot gridActiveColScrollRegion)) Then
			Return Nothing
		End If

		' Get the embeddable editor.
		'
		Dim editor As EmbeddableEditorBase = column.GetEditor(row)

		' let's keep a pointer to the embeddable editor
		' for use when we are in edit mode
		Me.embeddableEditorLastUsed = editor

		If editor IsNot Nothing Then
			' If the grid is disabled then don't display button and
			' also use the non-edit style borders
			Dim displayButton As Boolean = False
			Dim embeddableEditorOwnerActive As Boolean = False

			' In design mode, or on a grid base that is not UltraGrid, the editor gets no
			' button and is treated as inactive.
			If isUltraGrid AndAlso Not gridBase.DesignMode Then

				' The ButtonDisplayStyle property is used to determine how the editor button is displayed.
				If isActiveCell AndAlso csr Is gridActiveColScrollRegion AndAlso rsr Is gridActiveRowScrollRegion Then
					' With Always, the active cell shows the button regardless of editability.
					' Otherwise it needs to be editing or able to enter edit mode, and to be
					' modifiable.
					If ButtonDisplayStyle.Always = column.ButtonDisplayStyle Then
						embeddableEditorOwnerActive = True
						displayButton = embeddableEditorOwnerActive
					Else
						If cell.IsInEditMode OrElse cell.CanEnterEditMode Then
							displayButton = cell.CanBeModified
							embeddableEditorOwnerActive = displayButton
						End If
					End If
				Else
					Select Case column.ButtonDisplayStyle
						Case ButtonDisplayStyle.Always
							displayButton = True
							embeddableEditorOwnerActive = True

						Case ButtonDisplayStyle.OnRowActivate
							If row.IsActiveRow Then
								displayButton = True
								embeddableEditorOwnerActive = True
							End If

						Case ButtonDisplayStyle.OnCellActivate
							If isActiveCell Then
								displayButton = True
								embeddableEditorOwnerActive = True
							End If

						Case ButtonDisplayStyle.OnMouseEnter
							If Me.isMouseOverCell Then
								displayButton = True
								embeddableEditorOwnerActive = True
							End If

					End Select

					' Outside the active cell, every style but Always also requires that the
					' row's cell can enter edit mode and be modified.
					displayButton = displayButton AndAlso (ButtonDisplayStyle.Always = column.ButtonDisplayStyle OrElse (column.CanCellEnterEditMode(row) AndAlso column.CanBeModified(row)))
					embeddableEditorOwnerActive = displayButton
				End If
			End If

			' If this happens to be the element whose editor we are in then
			' return that element instead of trying to find another one
			If csr Is gridLayout.EmbeddableElementBeingEdited_ColScrollRegion AndAlso rsr Is gridLayout.EmbeddableElementBeingEdited_RowScrollRegion Then
				If isActiveCell AndAlso cell.IsInEditMode Then
					If Not gridLayout.EmbeddableElementBeingEdited Is Nothing Then
						embeddableUIElement = gridLayout.EmbeddableElementBeingEdited
					End If
				ElseIf Not gridLayout.EmbeddableElementBeingEdited Is Nothing AndAlso embeddableUIElement Is gridLayout.EmbeddableElementBeingEdited Then
					embeddableUIElement = Nothing
				End If
			End If

			' If the embeddable element is
			' for a different editor then toss it away
			If Not embeddableUIElement Is Nothing AndAlso embeddableUIElement.Editor IsNot editor Then
				embeddableUIElement = Nothing
			End If

			' Get the element from the editor
			embeddableUIElement = editor.GetEmbeddableElement(Me, row.GetEditorOwnerInfo(column), GridEmbeddableEditorOwnerInfoBase.GetOwnerContext(Me), displayButton, displayButton OrElse embeddableEditorOwnerActive, False, embeddableUIElement)

			' The returned element may be the one passed in, reused, or a new one. Callers
			' must use the return value.
			Return embeddableUIElement
		End If

		Return Nothing
	End Function


	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.InternalInitAppearance(appearance, requestedProps)
	End Sub

	Friend Sub InternalInitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Dim currentRow As UltraGridRow = Me.Row

		' Appearance comes from the layout's cached cell appearance, which is dirtied around
		' every draw.
		currentRow.Layout.ResolvedCachedCellAppearance(currentRow, Me.Column, appearance, requestedProps)
	End Sub

	Protected Overrides Sub OnBeforeDraw()
		' Clear the cached cell appearance each time these elements are redrawn
		' because they are redrawn when the data changes.
		'
		MyBase.OnBeforeDraw()
		If Me.Column IsNot Nothing Then
			Me.Column.Layout.DirtyCachedCellAppearanceData()
		End If
	End Sub

	' Clear the cached cell appearance each time these elements are redrawn
	' because they are redrawn when the data changes.
	'
	Protected Overrides Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
		MyBase.OnAfterDraw(drawParams)
		' The column may be Nothing sometimes.
		If Me.Column IsNot Nothing Then
			' Dirtying both before and after drawing means the next element or redraw never
			' uses a stale cached appearance.
			Me.Column.Layout.DirtyCachedCellAppearanceData()
		End If
	End Sub

	Friend ReadOnly Property RowCellAreaElement() As RowCellAreaUIElementBase
		Get
			' The direct parent is tried first. Only when it is not a row cell area is the
			' ancestor chain walked.
			Dim rcae As RowCellAreaUIElementBase = TryCast(Me.parentElement, RowCellAreaUIElementBase)

			If rcae Is Nothing Then
				rcae = CType(Me.Parent.GetAncestor(GetType(RowCellAreaUIElementBase)), RowCellAreaUIElementBase)
			End If

			Return rcae
		End Get
	End Property

	Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
		Get
			Return Me.borderSidesValue
		End Get
	End Property

	Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
		Return MyBase.OnMouseUp(e)
	End Function

	' helper method to put focus into edit mode control
	'
	Private Sub EnsureEditControlFocused()
		Dim gridCtrl As UltraGrid = TryCast(Me.Column.Layout.Grid, Infragistics.Win.UltraWinGrid.UltraGrid)
		Dim activeCell As UltraGridCell = If(gridCtrl IsNot Nothing, gridCtrl.ActiveCell, Nothing)
		' Focus is pushed only for UltraGrid, only when the grid itself has focus, and only
		' when the active cell is this cell and editing.
		Dim currentCell As UltraGridCell = If(gridCtrl IsNot Nothing, Me.Cell, Nothing)

		' if our cell is the active cell in edit mode then
		' focus the edit control
		If Not activeCell Is Nothing AndAlso activeCell Is currentCell AndAlso currentCell.IsInEditMode AndAlso gridCtrl.Focused Then
			Dim editor As EmbeddableEditorBase = Me.Column.GetEditor(Me.Row)

			If Not editor Is Nothing AndAlso editor.CanFocus AndAlso editor.IsInEditMode Then
				Try

					' Wrapped the focus call in a try/catch block.
					'
					If Infragistics.Shared.DisposableObject.HasSamePublicKey(editor.GetType()) Then
						' The permission is asserted only for editor types whose assembly has
						' the same public key as this library.
						Dim perm As New UIPermission(UIPermissionWindow.AllWindows)
						perm.Assert()
					End If


					' A failed focus call is swallowed and leaves focus where it was.
					editor.Focus()
				Catch

				End Try
			End If
		End If

	End Sub

	' Overrode OnClick to avoid the base element from activating the row
	'
	Protected Overrides Sub OnClick()

	End Sub

	' Do not invoke any cell related stuff at design-time.
	'
	Private ReadOnly Property RowLayoutDesignerElement() As Boolean
		Get
			Dim daui As DataAreaUIElement = CType(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
			Return Not daui Is Nothing AndAlso daui.RowLayoutDesignerElement
		End Get
	End Property

	Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

		' Do not invoke any cell related stuff at design-time.
		'
		If Me.RowLayoutDesignerElement Then
			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End If

		Dim retValue As Boolean

		retValue = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

		Dim currentCell As UltraGridCell = Me.Cell

		Dim embeddableUIElement As EmbeddableUIElementBase = Me.FindEmbeddableUIElement(False)

		If Not embeddableUIElement Is Nothing Then
			' Clicks inside the editor element are left to it, through
			' OnEmbeddableElementMouseDown.
			If embeddableUIElement.Rect.Contains(e.X, e.Y) Then
				Return retValue
			End If
		End If

		' Ctrl+click returns False without activating the cell.
		If Not adjustableArea AndAlso e.Button = MouseButtons.Left Then

			' If the ctrl key is down then just return without doing anything.
			' 
			If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
				Return False
			End If

			' The band's click action decides here, not the cell's.
			If Me.Column.Band.CellClickActionResolved = CellClickAction.Edit OrElse Me.Column.Band.CellClickActionResolved = CellClickAction.EditAndSelectText Then
				currentCell.SetFocusAndActivate(True, True)

				Me.EnsureEditControlFocused()

				Return True
			End If

			Return False
		Else
			' Exit edit mode on the active cell if any.
			'
			Dim activeCell As UltraGridCell = Me.Column.Layout.ActiveCell
			' For adjustable-area or non-left clicks, editing this cell keeps its focus. Any
			' other active cell is asked to leave edit mode.
			If activeCell Is currentCell AndAlso currentCell.IsInEditMode Then
				Me.EnsureEditControlFocused()
			ElseIf Not activeCell Is Nothing Then
				activeCell.ExitEditMode()
			End If
		End If

		Return retValue
	End Function

	Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
		Get
			Return True
		End Get
	End Property

	' Returns the item that should be selected when
	' this element is selected or un-selected
	'
	Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
		Get
			' With RowSelect the row is selected even when a cell is clicked.
			If Me.Column.Band.CellClickActionResolved = CellClickAction.RowSelect Then
				Return Me.Row
			Else
				Return Me.Cell
			End If
		End Get
	End Property

	Protected Overrides Sub OnDispose()
		Dim currentCell As UltraGridCell = Nothing
		' Only a cell that already exists is looked up, and only while the column is not
		' disposed.
		If Not Me.Row Is Nothing AndAlso Not Me.Column Is Nothing AndAlso Not CType(Me.Column, DisposableObject).Disposed Then
			currentCell = Me.Row.GetCellIfAllocated(Me.Column)
		End If

		' Don't leave edit mode in dispose if the layout is being disposed.
		'
		If Not currentCell Is Nothing AndAlso currentCell.IsInEditMode AndAlso Not currentCell.Layout Is Nothing AndAlso Not CType(currentCell.Layout, DisposableObject).Disposed Then
			currentCell.ExitEditMode(False, True)
		End If


		MyBase.OnDispose()
	End Sub

#End Region ' Virtual Overrides

	Public Overrides ReadOnly Property Adjustable() As Boolean
		Get
			Dim currentBand As UltraGridBand = If(Me.Row Is Nothing, Nothing, Me.Row.Band)

			If currentBand Is Nothing OrElse Me.Column Is Nothing Then
				Return False
			End If

			' Use the RowLayoutColumnInfo.AllowCellSizingResolved for row layout enabled
			' cell uis.
			'
			If currentBand.UseRowLayoutResolved Then
				Return RowLayoutSizing.None <> Me.Column.RowLayoutColumnInfo.AllowCellSizingResolved
			End If

			Return currentBand.ColumnSizingAreaResolved = ColumnSizingArea.CellsOnly OrElse currentBand.ColumnSizingAreaResolved = ColumnSizingArea.EntireColumn
		End Get
	End Property

	Public Overrides Sub ApplyAdjustment(ByVal delta As System.Drawing.Point)
		If Not Me.Adjustable Then
			Return
		End If

		Dim currentBand As UltraGridBand = Me.Column.Band
		Dim gridLayout As UltraGridLayout = currentBand.Layout

		' No resizing happens while the active cell is editing. If it is still in edit mode
		' after ExitEditMode, the adjustment is dropped.
		If Not gridLayout.ActiveCell Is Nothing AndAlso gridLayout.ActiveCell.IsInEditMode Then
			gridLayout.ActiveCell.ExitEditMode()

			' if the active cell is still in edit mode then we can't do
			' anything
			If Not gridLayout.ActiveCell Is Nothing AndAlso gridLayout.ActiveCell.IsInEditMode Then
				Return
			End If
		End If

		' Resize the columns in row layout mode based on constraints.
		'
		If currentBand.UseRowLayoutResolved Then
			' A running span drag is finished at the current mouse position. Otherwise the
			' layout item is resized by the delta within the container size.
			If Not Me.Grid Is Nothing AndAlso Not Me.Grid.gridBagLayoutDragStrategy Is Nothing Then
				Dim spanSizeTooltipPos As Point = Me.Grid.PointToClient(Control.MousePosition)
				Me.Grid.DragSpanEnd(spanSizeTooltipPos, Me, Me.Column.Header, Me.Column)
			Else
				currentBand.ResizeLayoutItem(Me.Column, Me.GetLayoutContainerSize(), delta)
			End If
		Else
			' The new width is the header extent plus the horizontal delta. Example: 100 and
			' -20 give 80.
			HeaderUIElement.ApplyAdjustmentNonRowLayoutMode(Me.Column.Header, Me.Column.Header.Extent + delta.X)
		End If

	End Sub

	Public Overrides Sub GetAdjustmentRange(ByVal point As System.Drawing.Point, ByRef range As UIElementAdjustmentRangeParams)
		MyBase.GetAdjustmentRange(point, range)

		' If this element isn't currently associated with a valid
		' band then don't allow any adjustments
		'
		Dim currentBand As UltraGridBand = Me.Row.Band
		Dim cellRect As Rectangle

		If currentBand Is Nothing Then
			Return
		End If

		cellRect = Me.Rect

		' The cell rect grows by the cell spacing on each side, so the limits below are taken
		' from the outer edge of the spacing.
		cellRect.Inflate(currentBand.CellSpacingResolved, currentBand.CellSpacingResolved)

		Dim rsr As UIElement = Me.GetAncestor(GetType(RowColRegionIntersectionUIElement))
		' With no region intersection ancestor, the control's client area bounds vertical
		' growth.
		Dim rowsRegionRect As Rectangle = If(Not rsr Is Nothing, rsr.Rect, Me.Control.ClientRectangle)

		' The work area is looked up for a 1x1 rect on the inflated cell's right edge. It caps
		' rightward growth in the non-zero deltaRight branch below.
		Dim workAreaRect As Rectangle = UIElement.GetDeskTopWorkArea(New Rectangle(cellRect.Right - 1, cellRect.Top + cellRect.Height \ 2, 1, 1))
		Dim deltaLeft As Integer = 0
		Dim deltaRight As Integer = 0

		Dim deltaUp As Integer = 0
		Dim deltaDown As Integer = 0

		If currentBand.UseRowLayoutResolved Then
			currentBand.GetLayoutItemResizeRange(Me.Column, Me.GetLayoutContainerSize(), deltaLeft, deltaRight, deltaUp, deltaDown)
		Else
			' Since the header has a fixed extent, get the resize range from the
			' header and normalize it to the column extent.
			'
			Me.Column.Header.GetResizeRange(deltaLeft, deltaRight)
			' The header can be wider than the column, and its range is measured on the
			' header. Example: header 120 and column 100 give 20, so a deltaRight of 50
			' becomes 30. Values not above the difference are left as they are.
			Dim extent As Integer = Me.Column.Header.Extent - Me.Column.Extent

			If deltaLeft > extent Then
				deltaLeft -= extent
			End If

			If deltaRight > extent Then
				deltaRight -= extent
			End If
		End If

		' Bound the adjustment range with the bands clip rect which is the 
		' bounds of the row/cell area.
		'
		Dim areaUIElement As DataAreaUIElement = CType(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
		Dim gridBar As Rectangle = Me.ControlElement.Rect
		' The bar is confined to the part of the control inside the data area's borders.
		Dim bandsClipRect As Rectangle = Rectangle.Intersect(gridBar, If(areaUIElement IsNot Nothing, areaUIElement.RectInsideBorders, gridBar))

		If Me.SupportsLeftRightAdjustmentsFromPoint(point) Then
			' Left is the shrink limit, as a non-positive delta: Left + deltaLeft - Right
			' equals deltaLeft - width. Example: width 100 and deltaLeft 30 give -70.
			range.maxDeltaLeft = Math.Min(0, cellRect.Left + deltaLeft - cellRect.Right)

			If deltaRight > 0 Then
				' Growth is capped by both the range and the screen work area. Example: width
				' 100, deltaRight 250 and 400 px of screen to the right give 150. A
				' non-positive deltaRight leaves only the screen limit.
				range.maxDeltaRight = Math.Max(0, Math.Min(workAreaRect.Right - cellRect.Right, deltaRight - cellRect.Width))
			Else
				range.maxDeltaRight = Math.Max(0, workAreaRect.Right - cellRect.Right)
			End If

			' The sizing bar spans the band clip rect, not just the cell, so it crosses the
			' whole visible data area.
			range.leftRightAdjustmentBar.Y = bandsClipRect.Top
			range.leftRightAdjustmentBar.Height = bandsClipRect.Bottom - bandsClipRect.Top
		End If

		If Me.SupportsUpDownAdjustmentsFromPoint(point) Then
			' This is the vertical counterpart of the left-right range. Growth is bounded by
			' the bottom of the scroll region element, or of the control's client area, not by
			' the screen.
			range.maxDeltaUp = Math.Min(0, cellRect.Top + deltaUp - cellRect.Bottom)
			If deltaDown > 0 Then
				range.maxDeltaDown = Math.Max(0, Math.Min(deltaDown - cellRect.Height, rowsRegionRect.Bottom - cellRect.Bottom))
			Else
				range.maxDeltaDown = Math.Max(0, rowsRegionRect.Bottom - cellRect.Bottom)
			End If

			range.upDownAdjustmentBar.X = bandsClipRect.Left
			range.upDownAdjustmentBar.Width = bandsClipRect.Right - bandsClipRect.Left
		End If
	End Sub

	Public Overrides Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Point) As Boolean
		Dim bReturnValue As Boolean = MyBase.SupportsLeftRightAdjustmentsFromPoint(point)

		If Not bReturnValue Then
			Return bReturnValue
		End If

		If Not Me.Adjustable Then
			Return False
		End If

		Dim currentBand As UltraGridBand = Me.Row.Band
		If currentBand Is Nothing Then
			Return False
		End If

		If Not currentBand.UseRowLayoutResolved Then
			' Check the extents min-max range when determining if
			' there is a fixed column width which would preclude the
			' need to show the resizing cursor.
			'
			Dim deltaLeft As Integer = 0
			Dim deltaRight As Integer = 0

			Me.Column.Header.GetResizeRange(deltaLeft, deltaRight)

			' When the left bound is zero or equals the right bound, the resize cursor is
			' offered only while the cell is wider than that bound.
			If deltaLeft = 0 OrElse deltaLeft = deltaRight Then
				Return Me.Rect.Width > deltaLeft
			End If

			Return True
		End If

		' Check if the cell is resizable in row layout mode and if so then return
		' true if it is horizontally resizable.
		'
		If RowLayoutSizing.Horizontal <> Me.Column.RowLayoutColumnInfo.AllowCellSizingResolved AndAlso RowLayoutSizing.Both <> Me.Column.RowLayoutColumnInfo.AllowCellSizingResolved Then
			Return False
		End If

		' If the modifier key is down, then don't offer any adjustments.
		' 
		If Me.RowLayoutDesignerElement AndAlso Control.ModifierKeys = Keys.Control Then
			Return False
		End If

		' Get the resize range from the layout item.
		'
		Dim deltaLeft2 As Integer = 0
		Dim deltaRight2 As Integer = 0
		Dim deltaTop2 As Integer = 0
		Dim deltaBottom2 As Integer = 0

		currentBand.GetLayoutItemResizeRange(Me.Column, Me.GetLayoutContainerSize(), deltaLeft2, deltaRight2, deltaTop2, deltaBottom2)

		' In row layout, horizontal sizing is refused when the left and right bounds are
		' equal and non-zero.
		If 0 <> deltaRight2 AndAlso deltaLeft2 = deltaRight2 Then
			Return False
		End If

		Return True
	End Function

	Public Overrides Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point) As Boolean
		Dim bReturnValue As Boolean = MyBase.SupportsUpDownAdjustmentsFromPoint(point)

		If Not bReturnValue Then
			Return bReturnValue
		End If

		If Not Me.Adjustable Then
			Return False
		End If

		Dim currentBand As UltraGridBand = Me.Row.Band
		If currentBand Is Nothing Then
			Return False
		End If

		If Not currentBand.UseRowLayoutResolved Then
			Return False
		End If

		If RowLayoutSizing.Vertical <> Me.Column.RowLayoutColumnInfo.AllowCellSizingResolved AndAlso RowLayoutSizing.Both <> Me.Column.RowLayoutColumnInfo.AllowCellSizingResolved Then
			Return False
		End If


		' If the modifier key is down, then don't offer any adjustments.
		' 
		If Me.RowLayoutDesignerElement AndAlso Control.ModifierKeys = Keys.Control Then
			Return False
		End If

		' Get the resize range from the layout item.
		'
		Dim deltaUp As Integer = 0
		Dim deltaDown As Integer = 0
		Dim deltaLeft As Integer = 0
		Dim deltaRight As Integer = 0

		currentBand.GetLayoutItemResizeRange(Me.Column, Me.GetLayoutContainerSize(), deltaLeft, deltaRight, deltaUp, deltaDown)

		' Vertical sizing is refused when the up and down bounds are equal and non-zero.
		If 0 <> deltaDown AndAlso deltaUp = deltaDown Then
			Return False
		End If

		Return True
	End Function

	Private Function GetLayoutContainerSize() As Size
		Dim rcaui As RowCellAreaUIElement = CType(Me.GetAncestor(GetType(RowCellAreaUIElement)), RowCellAreaUIElement)
		If Not rcaui Is Nothing Then
			Return rcaui.GetLayoutContainerSize()
		End If

		' An empty size is returned when there is no RowCellAreaUIElement ancestor.
		Return Size.Empty
	End Function

	Private ReadOnly Property SupportsAutoSizing() As Boolean
		Get
			' Card view and design mode never autosize.
			Return Not Me.Column Is Nothing AndAlso Me.Adjustable AndAlso Not Me.Column.Band.CardView AndAlso _
				Not Me.Column.Layout.Grid.DesignMode AndAlso Not ColumnAutoSizeMode.None = Me.Column.AutoSizeModeResolved
		End Get
	End Property

	Public Overrides Function GetAdjustableCursor(ByVal point As Point) As Cursor
		' The span modifier logic is in separate methods so we can
		' also use it elsewhere.
		'
		If GridUtils.IsControlKeyDown AndAlso Me.SupportsSpanSizing Then
			' With Ctrl held in row layout, the span cursors take precedence over every other
			' cursor. The result is recorded for OnKeyToggled.
			If Me.SupportsLeftRightSpanSizingFromPoint(point) Then
				Me.wasShowingSpanCursor = True
				Return Me.SpanResizeCursorHoriz
			ElseIf Me.SupportsUpDownSpanSizingFromPoint(point) Then
				Me.wasShowingSpanCursor = True
				Return Me.SpanResizeCursorVert
			End If
		End If

		Me.wasShowingSpanCursor = False

		' The autosize cursor is used only on an edge that allows horizontal but not vertical
		' sizing.
		If Me.SupportsAutoSizing AndAlso Me.SupportsLeftRightAdjustmentsFromPoint(point) AndAlso Not Me.SupportsUpDownAdjustmentsFromPoint(point) Then
			Dim autoSizeCursor As Cursor = Me.Column.Band.Layout.AutoSizeCursor
			If Not autoSizeCursor Is Nothing Then
				Return autoSizeCursor
			End If
		End If

		Return MyBase.GetAdjustableCursor(point)
	End Function

	Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
		Dim currentRow As UltraGridRow = Me.Row
		Dim currentBand As UltraGridBand = If(currentRow Is Nothing, Nothing, currentRow.Band)

		' If adjustable area has been double clicked then handle the autosizing...
		If adjustableArea AndAlso Not currentBand Is Nothing AndAlso Me.SupportsAutoSizing AndAlso Not Me.Control Is Nothing AndAlso _
			Me.SupportsLeftRightAdjustmentsFromPoint(Me.Control.PointToClient(Control.MousePosition)) Then

			' The double-click autosizes only on a horizontally sizable edge, tested at the
			' current mouse position. The DoubleClickCell event below fires in both cases.
			If currentBand.UseRowLayoutResolved Then
				currentBand.AutoResizeLayoutItem(Me.Column, currentRow.ParentCollection)
			Else
				HeaderUIElement.AutoResizeNonRowLayoutMode(Me.Column.Header, Me)
			End If
		End If

		' When double clicking on a cell fire the DoubleClickCell event.
		'
		If Not Me.Grid Is Nothing AndAlso Not Me.Cell Is Nothing Then
			' The event fires for clicks on the edges as well as the body.
			Me.Grid.FireEvent(GridEventIds.DoubleClickCell, New DoubleClickCellEventArgs(Me.Cell))
		End If

		MyBase.OnDoubleClick(adjustableArea)
	End Sub

	' Only indicate it is accessible when the cell is part of the 
	' active region.
	Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
		Get
			Dim intersectionElement As RowColRegionIntersectionUIElement = TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

			' With split regions only the copy in the active row and column regions is exposed
			' to accessibility.
			If Not intersectionElement Is Nothing AndAlso _
				intersectionElement.RowScrollRegion Is Me.Column.Layout.ActiveRowScrollRegion AndAlso _
				intersectionElement.ColScrollRegion Is Me.Column.Layout.ActiveColScrollRegion Then
				Return True
			End If

			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
		Get
			Return Me.Cell.AccessibilityObject
		End Get
	End Property

#Region "AdjustableUIElement region"

#Region "Private Properties"

	Private ReadOnly Property Band() As UltraGridBand
		Get
			If Me.Column Is Nothing Then
				Return Nothing
			End If
			Return Me.Column.Band
		End Get
	End Property

	Private ReadOnly Property Grid() As UltraGrid
		Get
			If Me.Column Is Nothing OrElse Me.Column.Layout Is Nothing Then
				Return Nothing
			End If

			Return TryCast(Me.Column.Layout.Grid, Infragistics.Win.UltraWinGrid.UltraGrid)
		End Get
	End Property

	Private ReadOnly Property SpanResizeCursorVert() As Cursor
		Get
			Dim gridControl As UltraGrid = Me.Grid
			If gridControl Is Nothing Then
				Return Nothing
			End If

			Return gridControl.SpanResizeCursorVert
		End Get
	End Property

	Private ReadOnly Property SpanResizeCursorHoriz() As Cursor
		Get
			Dim gridControl As UltraGrid = Me.Grid
			If gridControl Is Nothing Then
				Return Nothing
			End If

			Return gridControl.SpanResizeCursorHoriz
		End Get
	End Property

	Private ReadOnly Property SupportsSpanSizing() As Boolean
		Get
			' Check for the control modifier to indicate that
			' span sizing is possible.
			'
			If Not GridUtils.IsControlKeyDown Then
				Return False
			End If

			' Span sizing exists only in row layout bands.
			If Not Me.Band.UseRowLayoutResolved Then
				Return False
			End If

			Return True
		End Get
	End Property

#End Region ' Private Properties

	Friend Function SupportsLeftRightSpanSizingFromPoint(ByVal point As Point) As Boolean
		' This calls the base test, not this class's override. Span sizing needs only the
		' point on an edge and skips the Adjustable and range checks.
		If Not MyBase.SupportsLeftRightAdjustmentsFromPoint(point) Then
			Return False
		End If

		If Me.Band Is Nothing Then
			Return False
		End If

		Dim allowSpanSizing As GridBagLayoutAllowSpanSizing = Me.Band.AllowRowLayoutCellSpanSizingResolved
		Return GridBagLayoutAllowSpanSizing.All = allowSpanSizing OrElse GridBagLayoutAllowSpanSizing.Horizontal = allowSpanSizing
	End Function

	Friend Function SupportsUpDownSpanSizingFromPoint(ByVal point As Point) As Boolean
		If Not MyBase.SupportsUpDownAdjustmentsFromPoint(point) Then
			Return False
		End If

		If Me.Band Is Nothing Then
			Return False
		End If

		Dim allowSpanSizing As GridBagLayoutAllowSpanSizing = Me.Band.AllowRowLayoutCellSpanSizingResolved
		Return GridBagLayoutAllowSpanSizing.All = allowSpanSizing OrElse GridBagLayoutAllowSpanSizing.Vertical = allowSpanSizing
	End Function

	' Force the cursor to be updated when keys are pressed.
	'
	Friend Sub OnKeyToggled()
		If Not Me.Grid Is Nothing AndAlso Not Me.Band Is Nothing AndAlso Me.Band.UseRowLayoutResolved Then
			If Not Me.Grid.IsHandleCreated Then
				Return
			End If

			Dim clientPoint As Point = Me.Grid.PointToClient(Control.MousePosition)

			' Do not invoke the mouse position message if the cursor is not different. Doing so
			' can cause a stack overflow.
			'
			If Me.wasShowingSpanCursor = Me.WillShowSpanCursor(clientPoint) Then
				Return
			End If
		End If

		' The assert may fail when the assembly lacks the permission. The failure is ignored
		' and the position is still reassigned.
		Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
		Try
			permission.Assert()
		Catch
		End Try

		Try
			' Reassigning the current position leaves the pointer where it is and raises the
			' mouse position message the comment above refers to. Any failure is swallowed.
			Cursor.Position = Cursor.Position
		Catch
		End Try
	End Sub

	Private Function WillShowSpanCursor(ByVal point As Point) As Boolean
		If GridUtils.IsControlKeyDown AndAlso Me.SupportsSpanSizing Then
			If Me.SupportsLeftRightSpanSizingFromPoint(point) OrElse Me.SupportsUpDownSpanSizingFromPoint(point) Then
				Return True
			End If
		End If

		Return False
	End Function

	Protected Overrides Function CanStartAdjustment(ByVal e As MouseEventArgs) As Boolean
		Dim mousePoint As Point = New Point(e.X, e.Y)

		If Not Me.Grid Is Nothing AndAlso Me.SupportsSpanSizing Then
			If Me.SupportsLeftRightSpanSizingFromPoint(mousePoint) OrElse Me.SupportsUpDownSpanSizingFromPoint(mousePoint) Then
				' A span drag replaces the regular adjustment, and the base CanStartAdjustment
				' is not consulted.
				Dim allowHorizontal As Boolean = Me.SupportsLeftRightAdjustmentsFromPoint(mousePoint)

				Dim allowVertical As Boolean = Me.SupportsUpDownAdjustmentsFromPoint(mousePoint)
				Return Me.Grid.StartRowLayoutSpanResizeDrag(Me.Column, allowHorizontal, allowVertical)
			End If
		End If

		Return MyBase.CanStartAdjustment(e)
	End Function

	Protected Overrides Sub OnNewDeltaX(ByVal newDeltaX As Integer)
		' A non-null drag strategy means a span drag is running. Its move uses the actual
		' mouse position instead of the delta.
		If Not Me.Grid Is Nothing AndAlso Not Me.Grid.gridBagLayoutDragStrategy Is Nothing Then
			Dim clientPoint As Point = Me.Grid.PointToClient(Control.MousePosition)
			Me.Grid.DragSpanMove(clientPoint, Me, Me.Column.Header, Me.Column)
		Else
			MyBase.OnNewDeltaX(newDeltaX)
		End If


	End Sub

	Protected Overrides Sub OnNewDeltaY(ByVal newDeltaY As Integer)
		If Not Me.Grid Is Nothing AndAlso Not Me.Grid.gridBagLayoutDragStrategy Is Nothing Then
			Dim clientPoint As Point = Me.Grid.PointToClient(Control.MousePosition)
			Me.Grid.DragSpanMove(clientPoint, Me, Me.Column.Header, Me.Column)
		Else
			MyBase.OnNewDeltaY(newDeltaY)
		End If

	End Sub

	Protected Overrides ReadOnly Property DrawAdjustmentBarWhileSizing() As Boolean
		Get
			' There is no adjustment bar when resizing spans.
			'
			If Not Me.Grid Is Nothing AndAlso Not Me.Grid.gridBagLayoutDragStrategy Is Nothing Then
				Return False
			End If

			Return MyBase.DrawAdjustmentBarWhileSizing
		End Get
	End Property

	Public Overrides Sub OnElementAdjustmentAborted()
		' Reset the span resizing drag.
		'
		If Me.Grid Is Nothing Then
			Return
		End If

		' Clears any span drag begun in CanStartAdjustment, so later moves go back to the
		' regular adjustment.
		Me.Grid.ResetGridBagLayoutDragStrategy()
	End Sub
#End Region ' AdjustableUIElement region

	' This will get called when the mouse moves over this cell
	Protected Overrides Sub OnMouseEnter()

		' Keep track of this for button in cell display style.
		Me.isMouseOverCell = True

		' If we are suppressing mouse enter notifications from the grid then skip
		' the dirtying of the child elements
		Dim ultraGridControl As UltraGrid = If(Not Row Is Nothing, TryCast(Row.Layout.Grid, UltraGrid), Nothing)

		If ultraGridControl Is Nothing OrElse ultraGridControl.InvalidateCellOnMouseEnterLeave Then
			Me.DirtyChildElements()
		End If

		' A new entry allows one more tooltip on the next hover.
		Me.hasAlreadyShownTheToolTipSinceMouseHover = False

	End Sub

	' Calculates the rect of the cell's text.
	'
	Private Function GetTextSize(ByVal textElement As DependentTextUIElement) As Rectangle
		Dim currentColumn As UltraGridColumn = Me.Column
		If Not currentColumn Is Nothing Then
			Dim textValue As String = currentColumn.GetCellText(Me.Row)

			If textValue Is Nothing Then
				textValue = ""
			End If

			' An empty cell text gives an empty rect, which the hover logic treats as "no
			' tooltip".
			If textValue.Length < 1 Then
				Return Rectangle.Empty
			End If

			Dim cellAppearance As New AppearanceData()
			Dim cellRect As Rectangle = Rectangle.Empty
			Me.Row.GetCellRect(Me.Column, cellRect, cellAppearance)
			Dim textRect As Rectangle = textElement.RectInsideBorders

			If textRect.IsEmpty Then
				Return Rectangle.Empty
			End If

			Dim textFont As Font = Me.Column.Layout.Grid.Font
			Dim gridSpecifiedFont As Font = Nothing

			' Create the font. 
			If cellAppearance.HasFontData Then
				gridSpecifiedFont = cellAppearance.CreateFont(textFont)

				If Not gridSpecifiedFont Is Nothing Then
					textFont = gridSpecifiedFont
				End If
			End If

			' Create string format object that we will use to measure the text.
			'
			Dim sFormat As StringFormat

			Dim flags As StringFormatFlags = 0

			' Single-line text is measured without wrapping. Vertical text is measured in
			' vertical direction.
			If Not (TryCast(textElement, TextUIElementBase)).MultiLine Then
				flags = StringFormatFlags.NoWrap
			End If

			If (TryCast(textElement, TextUIElementBase)).Vertical Then
				flags = flags Or StringFormatFlags.DirectionVertical
			End If

			sFormat = New StringFormat(flags)

			Select Case cellAppearance.TextHAlign
				Case HAlign.Left
					sFormat.Alignment = StringAlignment.Near
				Case HAlign.Right
					sFormat.Alignment = StringAlignment.Far
				Case HAlign.Center
					sFormat.Alignment = StringAlignment.Center
			End Select

			Select Case cellAppearance.TextVAlign
				Case VAlign.Top
					sFormat.LineAlignment = StringAlignment.Near
				Case VAlign.Bottom
					sFormat.LineAlignment = StringAlignment.Far
				Case VAlign.Middle
					sFormat.LineAlignment = StringAlignment.Center
			End Select

			Dim cachedGraphics As Graphics = currentColumn.Layout.GetCachedGraphics()
			' Measured with the layout's cached Graphics, which must be released after use.
			Dim descriptionSize As Size = DrawUtility.MeasureString(cachedGraphics, textValue, textFont, textRect.Location, sFormat).ToSize()
			currentColumn.Layout.ReleaseCachedGraphics(cachedGraphics)
			sFormat.Dispose()

			' Only a font created from the cell appearance is disposed. The grid's own font is
			' not.
			If Not gridSpecifiedFont Is Nothing Then
				gridSpecifiedFont.Dispose()
			End If

			textRect.Size = descriptionSize

			' Adjust for alignment
			Select Case cellAppearance.TextHAlign
				Case HAlign.Left
					' Left-aligned text is shifted 2 px for padding.
					textRect.Offset(2, 0)
				Case HAlign.Right
					' Right-aligned text ends 2 px inside the cell's right edge.
					textRect.X = Me.Rect.Right - textRect.Width - 2
				Case HAlign.Center

					Dim textSize As Integer = textRect.Width
					Dim cellSize As Integer = Me.Rect.Width

					' Centering example: cell 100 and text 40 shift X by 30.
					textRect.X += (cellSize - textSize) \ 2

			End Select

			Return textRect
		End If

		Return Rectangle.Empty
	End Function

	' This will get called when the mouse hovers over this cell
	Protected Overrides Sub OnMouseHover()
		' if we have already shown the tooltip
		' since the last mouse over event then return without
		' doing anything.
		'
		If Me.hasAlreadyShownTheToolTipSinceMouseHover Then
			Return
		End If

		Dim gridBase As UltraGridBase = Me.Column.Layout.Grid
		If gridBase Is Nothing Then
			Return
		End If

		' If the mouse is captured then don't show the tooltip
		'
		If gridBase.Capture Then
			Return
		End If

		Dim clientPoint As Point = gridBase.ControlForGridDisplay.PointToClient(Control.MousePosition)

		' For OnMouseEnter buttons the children are rebuilt so the button appears, unless the
		' grid suppresses enter and leave invalidation.
		If Me.Column.ButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter Then
			Dim ultraGridControl As UltraGrid = TryCast(gridBase, UltraGrid)
			If ultraGridControl Is Nothing OrElse ultraGridControl.InvalidateCellOnMouseEnterLeave Then
				Me.DirtyChildElements()
			End If
		End If

		' Set a flag to indicate if we should show the tooltip.
		'
		Dim showToolTip As Boolean = False

		Dim currentCell As UltraGridCell = Nothing

		If Not Me.Row Is Nothing AndAlso Not Me.Column Is Nothing Then
			currentCell = Me.Row.GetCellIfAllocated(Me.Column)
		End If

		Dim textElement As DependentTextUIElement

		' The embeddable editor and the text element can't be in the 
		' element tree at the same time.
		'
		Dim embeddableUIElement As EmbeddableUIElementBase = Me.FindEmbeddableUIElement(False)

		Dim filterRow As UltraGridFilterRow
		Dim toolTipText As String
		Dim currentBand As UltraGridBand
		Dim cellAppearance As AppearanceData
		Dim cellRect As Rectangle
		Dim clipRect As Rectangle
		Dim textRect As Rectangle
		Dim textWidth As Integer
		Dim textHeight As Integer

		' Tooltip sources in priority order: the cell's own tooltip text, then the filter
		' row's tip, then an editor element whose data isn't fully visible, then cut-off text.
		' Last, any cell not in full editor display that has no text element gets a tip. Cells
		' in edit mode never get one.
		If Column.Band.TipStyleCellResolved <> TipStyle.Hide Then
			If currentCell Is Nothing OrElse Not currentCell.IsInEditMode Then
				If Not currentCell Is Nothing AndAlso Not currentCell.ToolTipTextResolved Is Nothing AndAlso currentCell.ToolTipTextResolved.Length > 0 Then
					showToolTip = True
				Else
					If TypeOf Row Is UltraGridFilterRow Then
						filterRow = CType(Row, UltraGridFilterRow)
						toolTipText = filterRow.GetCellTooltip(Column)
						showToolTip = Not (toolTipText Is Nothing) AndAlso toolTipText.Length > 0
					Else
						If Not embeddableUIElement Is Nothing Then
							showToolTip = Not embeddableUIElement.IsDataFullyVisible
						Else
							textElement = CType(Me.GetDescendant(GetType(DependentTextUIElement)), DependentTextUIElement)
							currentBand = Column.Band
							If Not textElement Is Nothing AndAlso Not currentBand Is Nothing Then

								cellAppearance = New AppearanceData()
								cellRect = Rectangle.Empty
								Me.Row.GetCellRect(Me.Column, cellRect, cellAppearance)

								clipRect = Me.ClipRect

								clipRect.Intersect(textElement.Rect)

								textWidth = clipRect.Width
								textHeight = clipRect.Height

								textRect = Me.GetTextSize(textElement)

								' If the cell is too small and the text is empty, then don't show the
								' tool-tip.
								'
								If textRect.IsEmpty Then
									showToolTip = False
								Else
									' Shrink the rect to exclude the text baseline.
									textRect.Inflate(-1, -2)
									textRect.Width += 1

									' The measured rect is first shrunk to leave out the
									' baseline. Example: 50x16 becomes 49x12. A tooltip shows
									' when that rect crosses the visible text area's left or
									' right edge, or is as wide as or taller than it.
									If textRect.Left < clipRect.Left OrElse textRect.Right > clipRect.Right OrElse textRect.Width >= textWidth OrElse textRect.Height > textHeight Then
										showToolTip = True
									Else
										showToolTip = False
									End If
								End If
							ElseIf Me.cellDisplayStyle <> CellDisplayStyle.FullEditorDisplay Then
								showToolTip = True
							End If
						End If
					End If
				End If
			End If
		End If

		Dim editorOwnerInfo As EmbeddableEditorOwnerBase = If(Not Row Is Nothing AndAlso Not Column Is Nothing, Row.GetEditorOwnerInfo(Column), Nothing)
		' Without editor owner info no tooltip is shown, whatever was decided above.
		showToolTip = showToolTip AndAlso Not editorOwnerInfo Is Nothing

		' Once showToolTip is true, the hover flag below is set even if no tip was shown.
		' Hovering again does nothing until the mouse re-enters.
		If showToolTip Then
			Dim tip As ToolTip = gridBase.TooltipTool

			If Not tip Is Nothing Then
				If Not currentCell Is Nothing AndAlso Not currentCell.ToolTipTextResolved Is Nothing AndAlso currentCell.ToolTipTextResolved.Length > 0 Then
					tip.ToolTipText = currentCell.ToolTipTextResolved
					' The cell's own tooltip text is shown over the whole cell rect.
					tip.Show(gridBase.ControlForGridDisplay.RectangleToScreen(Me.Rect), 0, True, True, True, Rectangle.Empty, False, False)
					Me.showingToolTip = True
				ElseIf TypeOf Row Is UltraGridFilterRow Then
					Dim tipFilterRow As UltraGridFilterRow = CType(Row, UltraGridFilterRow)
					Dim filterToolTipText As String = tipFilterRow.GetCellTooltip(Column)
					If Not (filterToolTipText Is Nothing) AndAlso filterToolTipText.Length > 0 Then
						tip.ToolTipText = filterToolTipText
						tip.Show(gridBase.ControlForGridDisplay.RectangleToScreen(Me.Rect), 0, True, True, True, Rectangle.Empty, False, False)
						Me.showingToolTip = True
					End If
				Else
					If Not embeddableUIElement Is Nothing Then
						Dim r As Rectangle = Me.Rect
						' The tip is drawn by the cell's editor with its owner and context, so
						' it shows the value as the editor renders it.
						tip.Show(gridBase.ControlForGridDisplay.RectangleToScreen(r), True, True, True, Rectangle.Empty, False, False, embeddableUIElement.Editor, embeddableUIElement.Owner, embeddableUIElement.OwnerContext)
						Me.showingToolTip = True
					Else
						' Calculate and adjust the cell's text rect and show that as the tooltip.
						'
						Dim cellTextElem As DependentTextUIElement = CType(Me.GetDescendant(GetType(DependentTextUIElement)), DependentTextUIElement)
						If Not cellTextElem Is Nothing Then
							Dim textAppearance As New AppearanceData()
							Dim textCellRect As Rectangle = Rectangle.Empty
							Me.Row.GetCellRect(Me.Column, textCellRect, textAppearance)

							Dim tipFont As Font = gridBase.Font
							Dim gridSpecifiedFont As Font = textAppearance.CreateFont(tipFont)

							If Not gridSpecifiedFont Is Nothing Then
								tipFont = gridSpecifiedFont
							End If

							Dim textClipRect As Rectangle = Me.ClipRect
							Dim textAreaRect As Rectangle = Me.GetTextSize(cellTextElem)
							textAreaRect.X = textClipRect.X
							' The tip covers the text's clip area, one pixel higher, and is
							' never shorter than the clip rect.
							textAreaRect.Y = textClipRect.Y - 1
							If textAreaRect.Height < textClipRect.Height Then
								textAreaRect.Height = textClipRect.Height
							End If

							Dim cellText As String = Me.Column.GetCellText(Me.Row)
							Dim toolTipRect As Rectangle = gridBase.ControlForGridDisplay.RectangleToScreen(textAreaRect)

							tip.SetMargin(1, 1, 1, 1)
							tip.ToolTipText = cellText
							tip.Font = tipFont
							tip.Show(toolTipRect, 0, False, False, True, Rectangle.Empty, False, False)

							Me.showingToolTip = True

							If Not gridSpecifiedFont Is Nothing Then
								gridSpecifiedFont.Dispose()
							End If
						ElseIf Me.cellDisplayStyle <> CellDisplayStyle.FullEditorDisplay Then
							' Determine if the value is truncated. Only if it is then show this tooltip.
							'
							Dim renderAppearance As New AppearanceData()
							Dim requestedProps As AppearancePropFlags = AppearancePropFlags.FontData
							Me.InitAppearance(renderAppearance, requestedProps)

							Dim fontBase As Font = gridBase.Font

							Dim gridSpecifiedFont As Font = renderAppearance.CreateFont(fontBase)

							If Not gridSpecifiedFont Is Nothing Then
								fontBase = gridSpecifiedFont
							End If

							Dim cachedGraphics As Graphics = Me.Column.Layout.GetCachedGraphics()
							Dim isTextTruncated As Boolean = False

							' Only CellUIElement supplies text. Other subclasses measure an
							' empty string, which is never reported as cut off.
							Dim textValue As String = If(TypeOf Me Is CellUIElement, CType(Me, CellUIElement).GetCellTextHelper(), String.Empty)

							If Not cachedGraphics Is Nothing Then
								Dim textSize As Size
								If editorOwnerInfo.IsMultiLine(Me) Then
									' Multi-line owners wrap at the inner width, so only
									' height can exceed the clip. Single-line text is measured
									' unwrapped.
									textSize = Size.Ceiling(DrawUtility.MeasureString(cachedGraphics, textValue, fontBase, Me.RectInsideBorders.Width))
								Else
									textSize = Size.Ceiling(DrawUtility.MeasureString(cachedGraphics, textValue, fontBase))
								End If
								Dim truncClipRect As Rectangle = Me.ClipRect
								' Any overflow on either axis counts as truncated.
								If truncClipRect.Width < textSize.Width OrElse truncClipRect.Height < textSize.Height Then
									isTextTruncated = True
								End If

								Me.Column.Layout.ReleaseCachedGraphics(cachedGraphics)
								cachedGraphics = Nothing
							End If

							If isTextTruncated Then
								tip.SetMargin(1, 1, 1, 1)
								tip.ToolTipText = textValue
								tip.Font = fontBase

								Dim editor As EmbeddableEditorBase = Me.Column.GetEditor(Me.Row)
								If Not editor Is Nothing Then
									tip.Show(gridBase.ControlForGridDisplay.RectangleToScreen(Me.Rect), True, True, True, Rectangle.Empty, False, False, editor, editorOwnerInfo, Me)
								Else
									tip.Show(gridBase.ControlForGridDisplay.RectangleToScreen(Me.Rect), 0, True, True, True, Rectangle.Empty, False, False)
								End If

								Me.showingToolTip = True
							End If

							If Not gridSpecifiedFont Is Nothing Then
								gridSpecifiedFont.Dispose()
							End If

							gridSpecifiedFont = Nothing
						End If
					End If
				End If
			End If

			' Prevent ShowToolTip spew for mousehover event between mouse enter/leave
			'
			Me.hasAlreadyShownTheToolTipSinceMouseHover = True
		End If
	End Sub

	' This will get called when the mouse leaves this cell
	Protected Overrides Sub OnMouseLeave()
		' Keep track of this for button in cell display style.
		Me.isMouseOverCell = False

		Dim gridBase As UltraGridBase = Me.Column.Layout.Grid
		If gridBase Is Nothing Then
			Return
		End If

		' The tooltip tool belongs to the grid. It is hidden only if this element showed it,
		' so another cell's tip is left alone.
		If Me.showingToolTip Then
			Me.showingToolTip = False

			Dim tip As ToolTip = gridBase.TooltipTool
			If Not tip Is Nothing Then
				tip.Hide()
			End If
		End If

		' invalidate this element unless the grid suppresses it
		Dim ultraGridControl As UltraGrid = TryCast(gridBase, UltraGrid)

		If ultraGridControl Is Nothing OrElse ultraGridControl.InvalidateCellOnMouseEnterLeave Then
			Me.DirtyChildElements()
		End If
	End Sub
End Class
