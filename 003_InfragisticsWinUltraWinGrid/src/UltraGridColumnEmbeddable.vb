' Abstract owner classes that let embeddable editors draw and edit grid cells of one column. The
' owner context passed in by an editor can be a cell element, a merged cell element, another UI
' element, a row or a cell, and the shared helpers turn it into a row and into row and column
' scroll regions. The first class answers column-wide questions and decides whether an editor may
' enter edit mode: it checks ownership, activates the scroll regions and the cell, and then hooks
' the editor. The second class adds per-cell data: editor context, null text, format, mask and
' double-click events.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinMaskedEdit

#Region "Grid Embeddable Owner base classes"

''' <summary>
''' _column, _band and _layout are captured once at construction; Band reads the column's band each
''' time instead of using _band.
''' </summary>
Friend MustInherit Class GridEmbeddableEditorOwnerInfoBase
	Inherits EmbeddableEditorOwnerBase

	Protected _column As UltraGridColumn = Nothing
	Protected _band As UltraGridBand = Nothing
	Protected _layout As UltraGridLayout = Nothing

	''' <summary>
	''' When True, OnEditorBeforeEnterEditMode returns True at once and skips every check and all
	''' activation.
	''' </summary>
	Friend dontHandleOnBeforeEnterEditMode As Boolean = False

	''' <summary>
	''' gridColumn must not be Nothing and must already belong to a band, because its band's layout
	''' is read immediately.
	''' </summary>
	Friend Sub New(ByVal gridColumn As UltraGridColumn)
		Me._column = gridColumn

		Me._band = gridColumn.Band
		Me._layout = Me._band.Layout

		GridUtils.ValidateNull(Me._layout)
	End Sub

	Friend ReadOnly Property Column As UltraGridColumn
		Get
			Return Me._column
		End Get
	End Property

	Friend ReadOnly Property Band As UltraGridBand
		Get
			Return Me._column.Band
		End Get
	End Property

	Friend ReadOnly Property Layout As UltraGridLayout
		Get
			Return Me._layout
		End Get
	End Property

       '''<summary>
       '''Returns a reference to the grid
       '''</summary>
       Friend ReadOnly Property Grid() As UltraGridBase
           Get
               Return Me._layout.Grid
           End Get
       End Property

	''' <summary>
	''' The cell element itself serves as the context; GetRowFromOwnerContext reverses this mapping.
	''' </summary>
	Friend Shared Function GetOwnerContext(ByVal cellElement As CellUIElementBase) As Object
		Return cellElement
	End Function

	''' <summary>
	''' The type checks run in a fixed order: cell element, row, merged cell element, any other UI
	''' element through GetContext, and finally a cell. Cell elements are tested first because they
	''' are also UI elements but carry the row directly. The result is Nothing when no form matches.
	''' </summary>
	Friend Shared Function GetRowFromOwnerContext(ByVal ownerContext As Object) As UltraGridRow
		Dim cellElement As CellUIElementBase = TryCast(ownerContext, CellUIElementBase)

		If Not cellElement Is Nothing Then
			Return cellElement.Row
		End If

		Dim row As UltraGridRow = TryCast(ownerContext, UltraGridRow)

		If row Is Nothing Then

			Dim mergedCellElem As MergedCellUIElement = TryCast(ownerContext, MergedCellUIElement)

			If Not mergedCellElem Is Nothing Then
				row = mergedCellElem.Row
			End If

			If row Is Nothing Then
				Dim element As UIElement = TryCast(ownerContext, UIElement)

				If Not element Is Nothing Then
					row = DirectCast(element.GetContext(GetType(UltraGridRow), True), UltraGridRow)
				End If

				If row Is Nothing Then
					Dim cell As UltraGridCell = TryCast(ownerContext, UltraGridCell)

					If Not cell Is Nothing Then
						row = cell.Row
					End If
				End If
			End If

		End If

		Return row
	End Function

	''' <summary>
	''' The result is Nothing for a context that is not a UI element or that does not sit under a
	''' row/column intersection element; GetColScrollRegion works the same way for the column
	''' region.
	''' </summary>
	Friend Shared Function GetRowScrollRegion(ByVal ownerContext As Object) As RowScrollRegion
		Dim element As UIElement = TryCast(ownerContext, UIElement)

		If element Is Nothing Then
			Return Nothing
		End If

		Dim rowColRegionIntersectionUIElem As RowColRegionIntersectionUIElement = DirectCast(element.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

		If Not rowColRegionIntersectionUIElem Is Nothing Then
			Return rowColRegionIntersectionUIElem.RowScrollRegion
		End If

		Return Nothing
	End Function

	Friend Shared Function GetColScrollRegion(ByVal ownerContext As Object) As ColScrollRegion
		Dim element As UIElement = TryCast(ownerContext, UIElement)

		If element Is Nothing Then
			Return Nothing
		End If

		Dim rowColRegionIntersectionUIElem As RowColRegionIntersectionUIElement = DirectCast(element.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

		If Not rowColRegionIntersectionUIElem Is Nothing Then
			Return rowColRegionIntersectionUIElem.ColScrollRegion
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Regions the context cannot supply fall back to the grid's active regions. The layout element
	''' is then searched for the intersection element that matches both regions. The result is
	''' Nothing when the layout has no UI element yet.
	''' </summary>
	Friend Function GetRCRIntersectionElem(ByVal ownerContext As Object) As RowColRegionIntersectionUIElement
		Dim rowRegion As RowScrollRegion = GetRowScrollRegion(ownerContext)
		Dim colRegion As ColScrollRegion = GetColScrollRegion(ownerContext)

		If rowRegion Is Nothing Then
			rowRegion = Me.Grid.ActiveRowScrollRegion
		End If

		If colRegion Is Nothing Then
			colRegion = Me.Grid.ActiveColScrollRegion
		End If

		Dim layoutUIElem As UIElement = Me.Layout.UIElement

		If layoutUIElem Is Nothing Then
			Return Nothing
		End If

		Return DirectCast(layoutUIElem.GetDescendant(GetType(RowColRegionIntersectionUIElement), New Object() {rowRegion, colRegion}), RowColRegionIntersectionUIElement)
	End Function

       ''' <summary>
       ''' Indicates whether the owner is in design mode. 
       ''' </summary>
       Public Overrides ReadOnly Property DesignMode() As Boolean
           Get
               Dim gridBase As UltraGridBase = Me.Grid

               ' With no grid, the owner reports that it is not in design mode.
               Return Not gridBase Is Nothing AndAlso gridBase.DesignMode
           End Get
       End Property

	Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
		Return Me.Grid
	End Function

	''' <summary>
	''' Only UI element contexts can be enabled, so rows and cells passed as contexts count as
	''' disabled and, through IsReadOnly, as read-only.
	''' </summary>
	Public Overrides Function IsEnabled(ByVal ownerContext As Object) As Boolean
		Dim element As UIElement = TryCast(ownerContext, UIElement)

		Return Not element Is Nothing AndAlso element.Enabled
	End Function

       Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
           Return Not Me.IsEnabled(ownerContext)
       End Function
		
	''' <summary>
	''' A key is mapped only for an owner attached to an UltraGrid; any key data that includes Alt
	''' is reported unmapped, and other keys are looked up against the grid's current state.
	''' </summary>
	Public Overrides Function IsKeyMapped(ByVal keyDataArg As Keys, ByVal element As EmbeddableUIElementBase) As Boolean
		If Me.Column Is Nothing Then
			Return False
		End If

		Dim gridControl As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)
		If gridControl Is Nothing Then
			Return False
		End If

		If Keys.Alt = (Keys.Alt And keyDataArg) Then
			Return False
		End If

		Return gridControl.KeyActionMappings.IsKeyMapped(keyDataArg, gridControl.GetCurrentState())
	End Function

	Public Overrides Sub OnEnterEditor(ByVal editor As EmbeddableEditorBase)
	End Sub

	Public Overrides Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
	End Sub

	Public Overrides Sub OnEditorMouseDown(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
		' A merged cell gets the mouse down directly; otherwise the nearest cell element ancestor
		' gets it. With neither, the event is dropped.
		Dim element As Object = embeddableElem.OwnerContext

		Dim mergedCellElem As MergedCellUIElement = TryCast(element, MergedCellUIElement)
		If Not mergedCellElem Is Nothing Then
			mergedCellElem.OnEmbeddableElementMouseDown(Me, e)
		Else
			Dim uiElem As UIElement = TryCast(element, UIElement)

			Dim cellElem As CellUIElementBase = If((Not uiElem Is Nothing), DirectCast(uiElem.GetAncestor(GetType(CellUIElementBase)), CellUIElementBase), Nothing)

			If Not cellElem Is Nothing Then
				cellElem.OnEmbeddableElementMouseDown(Me, e)
			End If
		End If
	End Sub

	Protected Overrides Function OnEditorBeforeEnterEditMode(ByVal editor As EmbeddableEditorBase, ByVal embeddableElement As EmbeddableUIElementBase) As Boolean
           If Me.dontHandleOnBeforeEnterEditMode = True Then
               Return True
           End If

		' These checks enforce that the element belongs to this owner and editor; a mismatch
		' throws instead of returning False.
		If editor IsNot embeddableElement.Editor Then
			Throw (New System.InvalidOperationException("Embeddable element's Editor does not match the editor parameter of OnEditorBeforeEnterEditMode."))
		End If

		If Me IsNot embeddableElement.Owner Then
			Throw (New System.InvalidOperationException("Embeddable element's Owner does not match the owner OnEditorBeforeEnterEditMode method is called on."))
		End If

		Dim row As UltraGridRow = GetRowFromOwnerContext(embeddableElement.OwnerContext)

		If row Is Nothing Then
               ' Such a request should not be made. You wouldn't get an embeddable element with this owner in a band
               ' different than column's band.
               '
			Throw (New System.InvalidOperationException("Invalid onwer context on the embeddable element."))
		End If

           ' If the row is in a sibling band, then return false because we can't enter edit mode in such a row.
           '
           If row.Band IsNot Me.Band Then
               Return False
           End If

		' The cell must exist for this column before any activation is attempted.
		Dim cell As UltraGridCell = row.Cells(Me.Column)

		If cell Is Nothing Then
			Return False
		End If

		' Only a full UltraGrid supports editing here; other grid types throw
		' NotSupportedException with a resource message.
		Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

		If gridControl Is Nothing Then
			Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_V2_NotSupportedException_309"))
		End If

		If gridControl.DesignMode Then
			Return False
		End If

		If gridControl.ClearAllSelected() Then
			' Fire the before row/cell deactivate event and cancel this operation
			' if it's cancelled. Other editing operations call this and they 
			' abort the operation if the before row/cell deactivate event is 
			' cancelled.
			Return False
		End If

		' The cell's own rules are checked before any scroll region or cell activation changes
		' state.
		If Not cell.CanEnterEditMode Then
			Return False
		End If

		Dim rowRegion As RowScrollRegion = GetRowScrollRegion(embeddableElement.OwnerContext)
		Dim colRegion As ColScrollRegion = GetColScrollRegion(embeddableElement.OwnerContext)

		' Assigning the active regions may not take effect, so the identity checks below abort if
		' either region differs from the one requested.
		gridControl.ActiveRowScrollRegion = rowRegion
		gridControl.ActiveColScrollRegion = colRegion

		If gridControl.ActiveRowScrollRegion IsNot rowRegion OrElse gridControl.ActiveColScrollRegion IsNot colRegion Then
			Return False
		End If

           ' Elements under a filter operator element must use the column's filter operator
           ' editor; all other elements must use the cell's resolved editor.
           If Not (Nothing Is DirectCast(embeddableElement, UIElement).GetAncestor(GetType(FilterOperatorUIElement))) Then
               If editor IsNot Me.Column.FilterOperatorEditorOwnerInfo.GetEditor(embeddableElement.OwnerContext) Then
                   Return False
               End If
           Else
               If cell.EditorResolved IsNot editor Then
                   Return False
               End If
           End If

		' Activation may leave a different cell active, so the check below aborts in that case.
		gridControl.ActiveCell = cell

		If gridControl.ActiveCell IsNot cell Then
			Return False
		End If
		
           ' Filter operator elements enter edit mode through the cell, and a True result from
           ' EnterEditMode returns False; other elements have the layout hooked into the editor.
           If Not (Nothing Is DirectCast(embeddableElement, UIElement).GetAncestor(GetType(FilterOperatorUIElement))) Then
               ' Now popup the editor.
               If cell.EnterEditMode(False) Then
                   Return False
               End If
           Else
               Me.Layout.HookIntoEditor(editor)
           End If

		' True lets the editor go on into edit mode; every False exit above leaves it out of edit
		' mode.
		Return True
       End Function 'OnEditorBeforeEnterEditMode


       ''' <summary>
       ''' The grid's image list is used, and the base list only when there is no grid.
       ''' </summary>
       Public Overrides Function GetImageList(ByVal ownerContext As Object) As ImageList
           Dim gridBase As UltraGridBase = Me.Grid

           If gridBase Is Nothing Then
               Return MyBase.GetImageList(ownerContext)
           End If

           Return gridBase.ImageList
       End Function

       Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
           Return False
       End Function

       Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As System.Windows.Forms.AccessibleEvents)
           ' Focus notifications are only passed on while the grid has the focus.
           '
           If AccessibleEvents.Focus <> eventId OrElse Me.Grid.Focused Then
               ' The child id 0 passed to the grid refers to the grid itself.
               Me.Grid.AccessibilityNotifyClientsInternal(eventId, 0)
           End If
       End Sub

       ''' <summary>
       ''' The grid's context menu takes precedence, and the base menu is used only when the grid
       ''' has none.
       ''' </summary>
       Public Overrides Function GetContextMenu(ByVal ownerContext As Object) As ContextMenu
           If Not Me.Grid Is Nothing _
               AndAlso Not Me.Grid.ContextMenu Is Nothing Then
               Return Me.Grid.ContextMenu
           End If

           Return MyBase.GetContextMenu(ownerContext)
       End Function

       Public Overrides Function IsVertical(ByVal ownerContext As Object) As Boolean
           ' For grid's embeddables the orientation is always horizontal.
           '
           Return False
       End Function

       Public Overrides Function EnterEditModeOnClick(ByVal ownerContext As Object) As Boolean
           Return False
       End Function

       ''' <summary>
       ''' True means a border style is supplied, and that style is None.
       ''' </summary>
       Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As UIElementBorderStyle) As Boolean
           borderStyle = UIElementBorderStyle.None
           Return True
       End Function

       Public Overrides Function UseDefaultEditorCursor(ByVal ownerContext As Object) As Boolean
           Return False
       End Function

       ''' <summary>
       ''' Graphics come from the layout's shared cache, so each GetCachedGraphics should be paired
       ''' with ReleaseCachedGraphics.
       ''' </summary>
       Public Overrides Function GetCachedGraphics(ByVal ownerContext As Object) As System.Drawing.Graphics
           Return Me.Layout.GetCachedGraphics()
       End Function

       Public Overrides Sub ReleaseCachedGraphics(ByVal gr As System.Drawing.Graphics)
           Me.Layout.ReleaseCachedGraphics(gr)
       End Sub

       Public Overrides Sub ShouldShowOverflowIndicator(ByVal ownerContext As Object, ByRef showOverflowIndicator As Boolean, ByRef showToolTip As Boolean, ByRef indicatorImage As Image)
           ' The base decides whether the overflow indicator is shown, but the tooltip is always
           ' turned off.
           MyBase.ShouldShowOverflowIndicator(ownerContext, showOverflowIndicator, showToolTip, indicatorImage)
           showToolTip = False
       End Sub

       ' Resolves the appearance for different areas of the editor
       Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags, ByVal area As Infragistics.Win.EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean

           ' Default and Display areas take the cell appearance. A merged cell element resolves
           ' its own appearance; every other context resolves through the layout for the row and
           ' this column.
           If area = EmbeddableEditorArea.Default OrElse area = EmbeddableEditorArea.Display Then

               Dim row As UltraGridRow = GetRowFromOwnerContext(ownerContext)

               ' This is captured before resolving, so the code below knows whether the cursor was
               ' requested at all.
               Dim hasResetCursor As Boolean = (AppearancePropFlags.Cursor And requestedProps) <> 0

               If TypeOf ownerContext Is MergedCellUIElement Then
                   CType(ownerContext, MergedCellUIElement).ResolveAppearance(appearance, requestedProps)
               Else
                   Me.Layout.ResolvedCachedCellAppearance(row, _column, appearance, requestedProps)
               End If

               '	If the cursor was requested and it's still unresolved, outside of
               '	an UltraGrid resolve it to the default cursor.
               '	
               If hasResetCursor Then
                   ' Outside an UltraGrid, a cursor that is still unresolved becomes the default
                   ' cursor. Its flag is then cleared with Xor, which works only because the bit
                   ' was just tested as set.
                   If Me.Column.Layout Is Nothing OrElse Not (TypeOf Me.Column.Layout.Grid Is UltraGrid) Then
                       If (AppearancePropFlags.Cursor And requestedProps) <> 0 Then
                           appearance.Cursor = Cursors.Default
                           requestedProps = requestedProps Xor AppearancePropFlags.Cursor
                       End If
                   End If
               End If

               Return True

           ElseIf area = EmbeddableEditorArea.MaskLiteral Then

               ' Mask literals take the column's appearance; Button areas are resolved by the row
               ' for this column, and any other area falls to the base.
               Me.Column.ResolveMaskLiteralsAppearance(appearance, requestedProps)
               Return True

           ElseIf area = EmbeddableEditorArea.Button Then

               ' get the data cell appearance
               Dim row As UltraGridRow = GetRowFromOwnerContext(ownerContext)

               ' resolve the cell appearance
               row.ResolveCellButtonAppearance(_column, appearance, requestedProps)
               Return True

           End If

           Return MyBase.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, customArea)

       End Function 'ResolveAppearance

       ''' <summary>
       ''' Three states: True for the element being edited, False for every other element while any
       ''' edit is in progress, and Default when no edit is in progress.
       ''' </summary>
       Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
           ' Find out whether the embeddable ui element is the active cell's
           ' embeddable element, not any random embeddable ui element.
           '

           Dim element As UIElement = TryCast(ownerContext, UIElement)

           If Not element Is Nothing AndAlso element Is Me.Layout.EmbeddableElementBeingEdited Then
               Return DefaultableBoolean.True
           End If

           If Not Me.Layout.EmbeddableElementBeingEdited Is Nothing Then
               Return DefaultableBoolean.False
           End If

           Return DefaultableBoolean.Default
       End Function

       Public Overrides Function GetDropDownListOffset(ByVal ownerContext As Object) As Size
           Return MyBase.GetDropDownListOffset(ownerContext)
       End Function

       Public Overrides Function WrapText(ByVal ownerContext As Object) As Boolean
           ' Text wraps exactly when the editor is multi-line, which the cell owner derives from
           ' the column.
           Return Me.IsMultiLine(ownerContext)
       End Function

   End Class

''' <summary>
''' Adds cell-level data on top of the column-level owner; the editor context is kept on the
''' group-by row or on the cell.
''' </summary>
Friend MustInherit Class GridCellEmbeddableEditorOwnerInfoBase
	Inherits GridEmbeddableEditorOwnerInfoBase

	Friend Sub New(ByVal gridColumn As UltraGridColumn)
		MyBase.New(gridColumn)
	End Sub

       Public Overrides Function GetShowInkButton(ByVal ownerContext As Object) As Infragistics.Win.ShowInkButton
           ' A column setting other than Default wins; Default defers to the base.
           Dim resolvedVal As ShowInkButton = Me.Column.ShowInkButtonResolved

           If ShowInkButton.Default <> resolvedVal Then
               Return resolvedVal
           End If

           Return MyBase.GetShowInkButton(ownerContext)
       End Function

       ''' <summary>
       ''' Group-by rows keep their own editor context. Reading uses GetCellIfAllocated, so Nothing
       ''' comes back when no cell object is available, whereas SetEditorContext goes through
       ''' row.Cells.
       ''' </summary>
       Public Overrides Function GetEditorContext(ByVal ownerContext As Object) As Object
           Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

           If Not row Is Nothing Then
               Dim groupByRow As UltraGridGroupByRow = TryCast(row, UltraGridGroupByRow)
               If Not groupByRow Is Nothing Then
                   Return groupByRow.EditorContext
               End If

               Dim cell As UltraGridCell = row.GetCellIfAllocated(Me._column)

               If Not cell Is Nothing Then
                   Return cell.EmbeddableEditorContext
               End If
           End If

           Return Nothing
       End Function

       Public Overrides Sub SetEditorContext(ByVal ownerContext As Object, ByVal editorContext As Object)
           Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

           If Not row Is Nothing Then

               Dim groupByRow As UltraGridGroupByRow = TryCast(row, UltraGridGroupByRow)
               If Not groupByRow Is Nothing Then
                   groupByRow.EditorContext = editorContext
                   Return
               End If

               ' Writing goes through row.Cells, unlike GetEditorContext, so the context is stored
               ' on the cell that row.Cells returns.
               Dim cell As UltraGridCell = row.Cells(Me._column)

               cell.EmbeddableEditorContext = editorContext
           End If
       End Sub

       ''' <summary>
       ''' Gets the null text of the column and stores it in the 'nullText' parameter.
       ''' </summary>
       ''' <param name="ownerContext">Owner context.</param>
       ''' <param name="nullText">String parameter to store the null text in.</param>
       ''' <returns>Always returns true.</returns>
       Public Overrides Function GetNullText(ByVal ownerContext As Object, ByRef nullText As String) As Boolean
           nullText = Me.Column.NullTextResolved
           Return True
       End Function

       ''' <summary>
       ''' When the context is not a cell element, the element is located through the row: the
       ''' intersection element for the context's regions is searched for a cell element that
       ''' matches the row and this column.
       ''' </summary>
       Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
           Dim cellElement As CellUIElementBase = TryCast(ownerContext, CellUIElementBase)

           If cellElement Is Nothing Then
               Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

               If Not row Is Nothing Then
                   Dim rcrElement As UIElement = GetRCRIntersectionElem(ownerContext)

                   cellElement = If((rcrElement Is Nothing), Nothing, DirectCast(rcrElement.GetDescendant(GetType(CellUIElementBase), New Object() {row, Column}), CellUIElementBase))
               End If
           End If

           If cellElement Is Nothing Then
               Return Nothing
           End If

           '	Do not allow editor to be created.
           '	
           Return cellElement.FindEmbeddableUIElement(False)
       End Function

       ''' <summary>
       ''' Both column values set are used together; otherwise each missing one comes from the base.
       ''' Example: Format "c" with FormatInfo Nothing gives "c" plus the base provider.
       ''' </summary>
       Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As IFormatProvider)
           ' Get the format from the column's Format and FormatInfo properties.
           '
           If Not _column.Format Is Nothing AndAlso Not _column.FormatInfo Is Nothing Then
               format = _column.Format
               provider = _column.FormatInfo
               Return
           End If

           ' Get the format from the base class.
           '
           Dim fFormat As String = Nothing
           Dim firmProv As IFormatProvider = Nothing
           MyBase.GetFormatInfo(ownerContext, fFormat, firmProv)

           format = If((Not _column.Format Is Nothing), _column.Format, fFormat)
           provider = If((Not _column.FormatInfo Is Nothing), _column.FormatInfo, firmProv)
       End Sub

       ''' <summary>
       ''' With UseEditorMaskSettings, the editor's settings win and the column's MaskInput fills in
       ''' only a missing mask. Otherwise the column mask comes first, the base is consulted only
       ''' for a missing mask, and the three modes always come from the column, overwriting anything
       ''' the base set.
       ''' </summary>
       Public Overrides Function GetMaskInfo(ByVal ownerContext As Object, ByRef mask As String, ByRef dataMode As Infragistics.Win.UltraWinMaskedEdit.MaskMode, ByRef displayMode As Infragistics.Win.UltraWinMaskedEdit.MaskMode, ByRef clipMode As Infragistics.Win.UltraWinMaskedEdit.MaskMode) As Boolean
           If Me._column.UseEditorMaskSettings Then
               MyBase.GetMaskInfo(ownerContext, mask, dataMode, displayMode, clipMode)
               If Nothing Is mask Then
                   mask = Me._column.MaskInput
               End If

               Return True
           End If

           mask = Me.Column.MaskInput
           If Nothing Is mask Then
               MyBase.GetMaskInfo(ownerContext, mask, dataMode, displayMode, clipMode)
           End If

           dataMode = Me.Column.MaskDataMode
           displayMode = Me.Column.MaskDisplayMode
           clipMode = Me.Column.MaskClipMode

           ' A date time editor displays its value with the literals.
           If displayMode = MaskMode.Raw Then
               Dim editor As EmbeddableEditorBase = Me.GetEditor(ownerContext)
               If TypeOf editor Is DateTimeEditor Then
                   displayMode = MaskMode.IncludeLiterals
               End If
           End If

           ' A date time column displays its value with the literals.
           If dataMode = MaskMode.Raw _
               AndAlso GetType(System.DateTime) Is Me.Column.DataType _
               Then
               displayMode = MaskMode.IncludeLiterals
           End If

           Return True
       End Function

       Public Overrides Function GetPadChar(ByVal ownerContext As Object, ByRef padChar As Char) As Boolean
           padChar = Me.Column.PadChar
           Return True
       End Function

       Public Overrides Function GetPromptChar(ByVal ownerContext As Object, ByRef promptChar As Char) As Boolean
           promptChar = Me.Column.PromptChar
           Return True
       End Function

       Public Overrides Function GetAutoEdit(ByVal ownerCotext As Object) As Boolean
           Return Me.Column.AutoEdit
       End Function

       Public Overrides Function IsMultiLine(ByVal ownerContext As Object) As Boolean
           Return Me._column.IsCellMultiLine
       End Function

       Public Overrides Sub OnEditorDoubleClick(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableClickEventArgs)
           ' Clicks on editor buttons raise no grid events. For a cell element context,
           ' DoubleClickCell fires before DoubleClickRow, and the base handler runs in every case.
           If Not e Is Nothing AndAlso Not e.IsButton Then
               Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

               If Not gridControl Is Nothing AndAlso TypeOf embeddableElem.OwnerContext Is CellUIElementBase Then
                   Dim cellElem As CellUIElementBase = TryCast(embeddableElem.OwnerContext, CellUIElementBase)

                   If Not cellElem.Cell Is Nothing Then
                       gridControl.FireEvent(GridEventIds.DoubleClickCell, New DoubleClickCellEventArgs(cellElem.Cell))
                   End If

                   If Not cellElem.Row Is Nothing Then
                       gridControl.FireEvent(GridEventIds.DoubleClickRow, New DoubleClickRowEventArgs(cellElem.Row, RowArea.Cell))
                   End If
               End If
           End If

           MyBase.OnEditorDoubleClick(embeddableElem, e)
       End Sub

       Public Overrides Function IsHotTrackingEnabled(ByVal ownerContext As Object) As Boolean
           ' We don't want any of the embeddable to be affected by the grid 
           ' cell hot tracking.
           Return False

       End Function

   End Class

#End Region
