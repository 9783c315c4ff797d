#Region "Imports"
Imports System.Collections
#End Region

#Region "FilterRowCellAreaUIElement"

''' <summary>
''' UI element used to display the cells of a filter row.
''' </summary>
''' <remarks>
''' 1. It creates instances of FilterCellUIElement.
''' </remarks>
Public Class FilterRowCellAreaUIElement
	Inherits Infragistics.Win.UltraWinGrid.RowCellAreaUIElementBase

	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Reuses a FilterCellUIElement taken from oldElems and creates one only when none is
	''' found, so repeated layout passes don't allocate a new cell element each time.
	''' </summary>
	Protected Overrides Function CreateCellUIElement(ByVal oldElems As UIElementsCollection) As CellUIElementBase

		Dim elem As FilterCellUIElement = CType(UIElement.ExtractExistingElement( _
			oldElems, GetType(Infragistics.Win.UltraWinGrid.FilterCellUIElement), True), Infragistics.Win.UltraWinGrid.FilterCellUIElement)

		If elem Is Nothing Then
			elem = New FilterCellUIElement(Me)
		End If

		Return elem

	End Function

End Class

#End Region  ' FilterRowCellAreaUIElement

#Region "FilterCellUIElement"

Public Class FilterCellUIElement
	Inherits Infragistics.Win.UltraWinGrid.CellUIElementBase

	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Public Sub New(ByVal parent As UIElement, ByVal column As Infragistics.Win.UltraWinGrid.UltraGridColumn)
		MyBase.New(parent, column)
	End Sub

	''' <summary>
	''' Creates and positions the child elements of the filter cell.
	''' </summary>
	Friend Overrides Sub PositionChildElementsHelper( _
	ByVal column As UltraGridColumn, _
	ByVal rowParam As UltraGridRow, _
	ByVal rsr As RowScrollRegion, _
	ByVal csr As ColScrollRegion)
		' Only an UltraGridFilterRow can supply the operator and clear button sizes used
		' below. Any other row leaves the cell with no children.
		Dim filterRow As UltraGridFilterRow = TryCast(rowParam, UltraGridFilterRow)

		' sanity check
		'
		If filterRow Is Nothing Then
			Me.ChildElements.Clear()
			Debug.Assert(False)
			Exit Sub
		End If

		' The existing operand, operator, clear button and prompt elements are pulled out
		' before the clear below, so they can be reused rather than recreated.
		Dim embeddableElement As EmbeddableUIElementBase = Me.FindEmbeddableUIElement(True)

		Dim opElement As FilterOperatorUIElement = _
			CType(UIElement.ExtractExistingElement(childElementsCollection, GetType(FilterOperatorUIElement), True), FilterOperatorUIElement)
		Dim clearButtonElement As FilterClearButtonUIElement = _
			CType(UIElement.ExtractExistingElement(childElementsCollection, GetType(FilterClearButtonUIElement), True), FilterClearButtonUIElement)
		Dim promptElement As Infragistics.Win.UltraWinGrid.RowPromptUIElement = _
			CType(UIElement.ExtractExistingElement(childElementsCollection, GetType(Infragistics.Win.UltraWinGrid.RowPromptUIElement), True), Infragistics.Win.UltraWinGrid.RowPromptUIElement)

		' It is important to clear the ChildElements collection first, since the call this
		' function make in order the determine the EmbeddableUIElement will cause verifictation
		' of the rows and cause this function to be called recursively, resulting in duplicate
		' fields and value editors
		'
		Me.ChildElements.Clear()

		Dim band As UltraGridBand = filterRow.BandInternal
		Debug.Assert(band IsNot Nothing)

		Dim operatorLocation As FilterOperatorLocation = column.FilterOperatorLocationResolved

		Dim totalRect As Rectangle = Me.RectInsideBorders
		Dim activeCell As UltraGridCell = filterRow.GetCellIfAllocated(column)

		embeddableElement = GetEmbeddableEditorElementHelper(column, filterRow, rsr, csr, activeCell, embeddableElement)

		' With no operand editor at all, edit elements count as included, so the clear button
		' can still appear.
		Dim includeEditElements As Boolean = (embeddableElement Is Nothing OrElse embeddableElement.IncludeEditElements)


		Dim opRectFirst As Rectangle = Rectangle.Empty
		Dim opHeight As Integer
		Dim opWidth As Integer

		If FilterOperatorLocation.AboveOperand = operatorLocation Then
			' AboveOperand: the operator takes a full-width strip at the top and the operand
			' area loses the same height. For example, a 40 px cell with a 16 px operator
			' height leaves 24 px for the operand.
			opHeight = filterRow.GetIdealOpearatorCellHeight(column)
			opRectFirst = totalRect
			opRectFirst.Height = opHeight
			totalRect.Y += opHeight
			totalRect.Height -= opHeight
		ElseIf FilterOperatorLocation.WithOperand = operatorLocation Then
			' WithOperand: the operator sits at the left, capped at the cell width, and the
			' operand starts at its right edge. For example, with width 100 and an 18 px
			' button, the operator is 18 wide and the operand is 82 wide at X+18. Any other
			' location leaves opRectFirst empty, so no operator element is added.
			opWidth = filterRow.GetIdealOperatorButtonSize().Width

			opRectFirst = totalRect
			opRectFirst.Width = System.Math.Min(totalRect.Width, opWidth)
			totalRect.Width -= opRectFirst.Width
			totalRect.X = opRectFirst.Right

		End If

		'We should add the image or combo editor before the value area so the child
		'elements stay in the expected order.
		'
		If Not opRectFirst.Width <= 0 AndAlso Not opRectFirst.Height <= 0 Then

			' Reached only when the operator rect has positive width and height. A cell with
			' no width left gets no operator element.
			If opElement Is Nothing Then
				opElement = New FilterOperatorUIElement(Me)
			End If

			opElement.Rect = opRectFirst
			Me.ChildElements.Add(opElement)
		End If

		'Moved so we have just the desired cell rect to work with for the one that uses
		'the value editor and which might need to be stretched if we don't have a clear button.
		'
		Dim opRectSecond As Rectangle
		' The clear button needs edit elements (or no operand editor) and the column's
		' resolved clear button visibility.
		If includeEditElements AndAlso column.FilterClearButtonVisibleResolved Then

			opRectSecond = totalRect
			' Clamped to the remaining width, so totalRect.Width cannot go below zero here.
			opRectSecond.Width = System.Math.Min(totalRect.Width, filterRow.GetIdealClearButtonSize().Width)
			totalRect.Width -= opRectSecond.Width

			' With the operator above, the clear button takes the left edge and the operand
			' shifts right. Otherwise the button goes to the right edge, after the operand.
			' For example, with a remaining 82 wide at X=18 and an 18 px button, the operand
			' is 18..82 and the button is 82..100.
			If FilterOperatorLocation.AboveOperand = operatorLocation Then
				totalRect.X = opRectSecond.Right
			Else
				opRectSecond.X = totalRect.Right
			End If

			If Not opRectSecond.Width <= 0 AndAlso Not opRectSecond.Height <= 0 Then

				If clearButtonElement Is Nothing Then
					clearButtonElement = New FilterClearButtonUIElement(Me)
				End If

				clearButtonElement.Rect = opRectSecond
				Me.ChildElements.Add(clearButtonElement)
			End If
		End If

		' The operand editor gets only what is left after the operator and clear button were
		' carved out.
		If embeddableElement IsNot Nothing Then
			embeddableElement.Rect = totalRect
			Me.ChildElements.Add(embeddableElement)

		End If

		' Position prompt elements and add them to the child elements collection.
		' 
		Infragistics.Win.UltraWinGrid.RowPromptUIElement.AddRowPromptElementHelper( _
			filterRow, Me, Nothing, promptElement)
	End Sub

End Class

#End Region ' FilterCellUIElement

#Region "Fliter Operator"

''' <summary>
''' UIElement to display the filter operator dropdown
''' </summary>
''' <remarks>
''' The primary context for the element is expected to be the filterrow(UltraGridFilterRow object)
''' </remarks>
Public Class FilterOperatorUIElement
	Inherits UIElement

	Friend Const DEFAULT_FILTER_OPERATOR_BUTTON_SIZE As Integer = 18

#Region "Member Variables"

	''' <summary>
	''' Set in PositionChildElements and read by BorderSides, so the borders follow the last
	''' positioning pass.
	''' </summary>
	Private displayingButton As Boolean = False

#End Region 'Member Variables

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="parent">Parent element.</param>
	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Initializes the appearance for the FilterOperatorUIElement element.
	''' </summary>
	''' <param name="appData">Reference to an AppearanceData object to be updated.</param>
	''' <param name="flags">AppearancePropFlags that specify which appearance data should be resolved.</param>
	''' <remarks>
	''' <p class="body">This method is overriden from UIElement and resolves the filter operator appearance of the column.</p>
	''' <seealso cref="Infragistics.Win.AppearanceData"></seealso>
	''' <seealso cref="Infragistics.Win.AppearancePropFlags"></seealso>
	''' </remarks>
	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)

		Me.Column.ResolveFilterOperatorAppearance(appData, flags)

	End Sub

	''' <summary>
	''' Returns the associated FilterRow(UltraGridFilterRow object) object.
	''' </summary>
	Public ReadOnly Property FilterRow() As UltraGridFilterRow
		Get
			Return CType(Me.GetContext(GetType(UltraGridFilterRow), True), UltraGridFilterRow)
		End Get
	End Property

	''' <summary>
	''' Returns the associated column(UltraGridColumn object)
	''' </summary>
	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return CType(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
		End Get
	End Property

	''' <summary>
	''' Returns the sides of the element on which borders are drawn.
	''' </summary>
	Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
		Get

			' For any location other than WithOperand, only a bottom border is drawn,
			' separating the operator strip from the operand below it.
			If FilterOperatorLocation.WithOperand <> Me.Column.FilterOperatorLocationResolved Then
				Return System.Windows.Forms.Border3DSide.Bottom
			End If

			' When displaying a button, don't draw any borders.
			' 
			If displayingButton Then
				Return CType(0, System.Windows.Forms.Border3DSide)
			End If

			' WithOperand without a button: a right border divides the operator from the
			' operand to its right.
			Return System.Windows.Forms.Border3DSide.Right
		End Get
	End Property

	''' <summary>
	''' Returns the border style of the filter operator.
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
		Get
			Return Me.Column.Band.BorderStyleFilterOperatorResolved
		End Get
	End Property

	''' <summary>
	''' Overridden, will use EmbeddableEditor to position the combo editor in the area 
	''' depending on its size and location
	''' </summary>
	Protected Overrides Sub PositionChildElements()

		Dim currentFilterRow As UltraGridFilterRow = Me.FilterRow
		Dim band As UltraGridBand = currentFilterRow.BandInternal
		Debug.Assert(band IsNot Nothing)

		Dim currentColumn As UltraGridColumn = Me.Column
		Dim operatorLocation As FilterOperatorLocation = currentColumn.FilterOperatorLocationResolved

		Dim editor As EmbeddableEditorBase = currentColumn.FilterOperatorEditor

		'
		'find the embeddable element child element
		Dim embeddableElement As EmbeddableUIElementBase = _
			Infragistics.Win.UltraWinGrid.CellUIElementBase.FindEmbeddableUIElement(Me.childElementsCollection, True)

		' clear the child collection in order to not try to reuse
		' elements as this can cause the embeddable to try to place
		' an editor in a parent of its containing element which in
		' turn will cause it to be positioned before it is added
		' to the collection which in turn can cause a stack overflow
		' exception in the collection's oncollectionchanged method
		'
		Me.ChildElements.Clear()

		' The button decision follows the owning filter cell's operand editor. If there is no
		' filter cell ancestor, or it has no operand editor, the button is shown.
		Dim cellElem As FilterCellUIElement = CType(Me.Parent.GetAncestor(GetType(Infragistics.Win.UltraWinGrid.FilterCellUIElement)), FilterCellUIElement)

		Dim cellEmbeddableElem As EmbeddableUIElementBase = If(cellElem IsNot Nothing, cellElem.FindEmbeddableUIElement(False), Nothing)
		displayingButton = cellEmbeddableElem Is Nothing OrElse cellEmbeddableElem.IncludeEditElements

		'The filter operator editors are not scrolled and should never have a parent. However,
		'they still need to be attached to an element within the grid.
		'
		embeddableElement = editor.GetEmbeddableElement( _
			Me, currentColumn.FilterOperatorEditorOwnerInfo, _
			Me, displayingButton, displayingButton, False, False, embeddableElement)

		' When a button is displayed, BorderSides returns none, so the editor fills the whole
		' element.
		embeddableElement.Rect = Me.RectInsideBorders

		'We need to add the resulting element before it can participate in positioning.
		'
		Me.ChildElements.Add(embeddableElement)
	End Sub


End Class

#End Region 'Fliter Operator

#Region "FilterClearButtonUIElement"

Public Class FilterClearButtonUIElement
	Inherits ImageAndTextButtonUIElement

	Friend Const DEFAULT_FILTER_CLEAR_BUTTON_SIZE As Integer = 18

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Initializes the appearance for the FilterClearButtonUIElement element.
	''' </summary>
	''' <param name="appData">Reference to an AppearanceData object to be updated.</param>
	''' <param name="flags">AppearancePropFlags that specify which appearance data should be resolved.</param>
	''' <remarks>
	''' <p class="body">This method is overriden from UIElement and uses the filter clear button appearance for the band.</p>
	''' <seealso cref="Infragistics.Win.AppearanceData"></seealso>
	''' <seealso cref="Infragistics.Win.AppearancePropFlags"></seealso>
	''' </remarks>
	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)

		Me.FilterRow.Band.ResolveFilterClearButtonAppearance(appData, flags)

	End Sub

	''' <summary>
	''' Returns the FilterRow, set when element is created.
	''' </summary>
	Friend ReadOnly Property FilterRow() As UltraGridFilterRow
		Get
			Return CType(Me.GetContext(GetType(UltraGridFilterRow), True), UltraGridFilterRow)
		End Get
	End Property

	''' <summary>
	''' Returns the column associated with the button, set when element is created.
	''' </summary>
	Friend ReadOnly Property Column() As UltraGridColumn
		Get
			Return CType(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
		End Get
	End Property

	''' <summary>
	''' Positions the image of the button and sets its tooltip.
	''' </summary>
	Protected Overrides Sub PositionChildElements()
		Dim band As UltraGridBand = Me.FilterRow.Band

		'element image positioning
		Me.UseTextPlacement = False

		'reset style
		'
		Me.Style = band.ButtonStyleResolved

		'Make sure that we getting it's appearance
		Dim appData As AppearanceData = New AppearanceData
		' Only the Image flag is requested, so just the band's filter clear button image is
		' resolved here.
		Dim flags As AppearancePropFlags = AppearancePropFlags.Image
		Me.InitAppearance(appData, flags)

		Me.Image = appData.GetImage(band.Layout.Grid.ImageList)
		' The image is scaled to the button whatever its source size.
		Me.ScaleImage = Infragistics.Win.ScaleImage.Always

		' Runs after Style, Image and UseTextPlacement are set, so the base positioning uses
		' them.
		MyBase.PositionChildElements()

		' With no column context, the row-level tooltip string is used. Otherwise the column
		' caption is put into the filter-cell tooltip.
		Me.ToolTipItem = GridUtils.CreateToolTipItem( _
			If(Me.Column Is Nothing, Infragistics.Shared.SR.GetString("FilterClearButtonToolTip_RowSelector"), Infragistics.Shared.SR.GetString("FilterClearButtonToolTip_FilterCell", Me.Column.Header.Caption)), _
			Me.ToolTipItem)
	End Sub

	''' <summary>
	''' Handles the click on the button
	''' </summary>
	''' <param name="sender">The element that was clicked.</param>
	''' <param name="e">Event arguments.</param>
	Private Sub ButtonClicked(ByVal sender As Object, ByVal e As UIElementEventArgs) Handles MyBase.ElementClick
		' A click without a filter row context is ignored. Column may be Nothing and is passed
		' on as it is.
		If Me.FilterRow IsNot Nothing Then
			Me.FilterRow.OnFilterClearButtonClicked(Me.Column)

		End If
	End Sub


	''' <summary>
	''' Overridden will remove the event handler for the button
	''' </summary>
	Protected Overrides Sub OnDispose()
		' Detaches the click handler that the Handles clause wired up.
		RemoveHandler MyBase.ElementClick, AddressOf Me.ButtonClicked
	End Sub

End Class

#End Region 'FilterClearButtonUIElement 
