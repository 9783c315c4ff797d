''' <summary>
''' The cell of a row under a column. Its Value is the row's value of the column (read and written
''' through the row's list object); Text is that value formatted by the column.
''' </summary>
Public Class UltraGridCell
	Inherits GridItemBase

	Private ReadOnly cellsValue As CellsCollection
	Private ReadOnly columnValue As UltraGridColumn
	Private unboundValueField As Object = Nothing
	Private hiddenValue As Boolean = False
	Private selectedValue As Boolean = False
	Private dataChangedValue As Boolean = False
	Private activationValue As Activation = Activation.AllowEdit
	Friend EmbeddableEditorContext As Object = Nothing

	Friend Sub New(ByVal cells As CellsCollection, ByVal column As UltraGridColumn)
		Me.cellsValue = cells
		Me.columnValue = column
	End Sub

	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me.cellsValue.Row
		End Get
	End Property

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return Me.columnValue
		End Get
	End Property

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.columnValue.Band
		End Get
	End Property

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.columnValue.Layout
		End Get
	End Property

	''' <summary>
	''' The row's value of the column; setting it writes it to the row's list object.
	''' </summary>
	Public Overridable Property Value() As Object
		Get
			Return Me.Row.GetCellValue(Me.columnValue)
		End Get
		Set(ByVal value As Object)
			Me.Row.SetCellValue(Me.columnValue, value, False)
			Me.dataChangedValue = True
		End Set
	End Property

	''' <summary>
	''' The value of an unbound column, kept in the cell.
	''' </summary>
	Friend Property UnboundValue() As Object
		Get
			Return Me.unboundValueField
		End Get
		Set(ByVal value As Object)
			Me.unboundValueField = value
		End Set
	End Property

	''' <summary>
	''' The value as text, formatted by the column's Format; a null value shows the column's
	''' NullText.
	''' </summary>
	Public ReadOnly Property Text() As String
		Get
			Dim v As Object = Me.Value
			If v Is Nothing OrElse TypeOf v Is DBNull Then
				Return If(Me.columnValue.NullText, String.Empty)
			End If
			' A value list of the column (a drop-down, a value list) shows its display text for
			' the value.
			Dim valueList As IValueList = Me.Row.GetValueListResolved(Me.columnValue)
			If Not valueList Is Nothing Then
				Dim index As Integer = -1
				Dim displayText As String = valueList.GetText(v, index)
				If Not displayText Is Nothing Then
					Return displayText
				End If
			End If
			Dim format As String = Me.columnValue.Format
			Dim formattable As IFormattable = TryCast(v, IFormattable)
			If Not format Is Nothing AndAlso format.Length > 0 AndAlso Not formattable Is Nothing Then
				Return formattable.ToString(format, Me.columnValue.FormatInfo)
			End If
			Return v.ToString()
		End Get
	End Property

	Public Overridable Property Hidden() As Boolean
		Get
			Return Me.hiddenValue
		End Get
		Set(ByVal value As Boolean)
			Me.hiddenValue = value
		End Set
	End Property

	Public Property Selected() As Boolean
		Get
			Return Me.selectedValue
		End Get
		Set(ByVal value As Boolean)
			Me.selectedValue = value
		End Set
	End Property

	Friend Overrides ReadOnly Property IsItemSelected() As Boolean
		Get
			Return Me.selectedValue
		End Get
	End Property

	Public Property Activation() As Activation
		Get
			Return Me.activationValue
		End Get
		Set(ByVal value As Activation)
			Me.activationValue = value
		End Set
	End Property

	Friend Overridable ReadOnly Property ActivationResolved() As Activation
		Get
			If Activation.AllowEdit <> Me.activationValue Then
				Return Me.activationValue
			End If
			Return Me.Row.GetResolvedCellActivation(Me.columnValue)
		End Get
	End Property

	Friend Overridable ReadOnly Property CanBeModified() As Boolean
		Get
			Return Activation.AllowEdit = Me.ActivationResolved
		End Get
	End Property

	Friend Overridable ReadOnly Property NullableResolved() As Nullable
		Get
			Return Me.columnValue.Nullable
		End Get
	End Property

	Public ReadOnly Property DataChanged() As Boolean
		Get
			Return Me.dataChangedValue
		End Get
	End Property

	Friend Sub SetDataChanged(ByVal value As Boolean)
		Me.dataChangedValue = value
	End Sub

	Friend ReadOnly Property IsFilterRowCell() As Boolean
		Get
			Return Me.Row.IsFilterRow
		End Get
	End Property

	''' <summary>
	''' The grid that shows the cell; Nothing without a layout or in a drop-down.
	''' </summary>
	Private ReadOnly Property OwnerGrid() As UltraGrid
		Get
			Return If(Me.Layout Is Nothing, Nothing, TryCast(Me.Layout.Grid, UltraGrid))
		End Get
	End Property

	Friend ReadOnly Property IsActiveCell() As Boolean
		Get
			Dim grid As UltraGrid = Me.OwnerGrid
			Return Not grid Is Nothing AndAlso grid.ActiveCell Is Me
		End Get
	End Property

	''' <summary>
	''' Makes the cell the grid's active cell.
	''' </summary>
	Public Sub Activate()
		Dim grid As UltraGrid = Me.OwnerGrid
		If Not grid Is Nothing Then
			grid.ActiveCell = Me
			Me.OnActiveStateChanged(True)
		End If
	End Sub

	Friend Overridable Sub OnActiveStateChanged(ByVal activated As Boolean)
	End Sub

	Friend Overridable Sub OnAfterCellEnterEditMode()
	End Sub

	Friend Overridable Sub OnAfterCellExitEditMode()
	End Sub

	Friend Overridable Sub CellChangeHelper(ByVal sender As Object, ByVal ev As EventArgs)
		Dim grid As UltraGrid = Me.OwnerGrid
		If Not grid Is Nothing Then
			grid.FireEvent(GridEventIds.CellChange, New CellEventArgs(Me))
		End If
	End Sub

	Public Overrides Function ToString() As String
		Return Me.Text
	End Function

	''' <summary>
	''' The accessibility object of the cell.
	''' </summary>
	Public Class CellAccessibleObject
		Inherits AccessibleObjectWrapper

		Private ReadOnly item As UltraGridCell

		Public Sub New(ByVal item As UltraGridCell)
			Me.item = item
		End Sub

		Public Overrides ReadOnly Property Role() As AccessibleRole
			Get
				Return AccessibleRole.Cell
			End Get
		End Property

		Public Overrides Property Name() As String
			Get
				Return Me.item.Text
			End Get
			Set(ByVal value As String)
			End Set
		End Property
	End Class

	Friend ReadOnly Property ColumnHeader() As ColumnHeader
		Get
			Return Me.columnValue.Header
		End Get
	End Property

	''' <summary>
	''' The element that shows the cell, if it is shown.
	''' </summary>
	Friend Function GetUIElement(ByVal verifyElements As Boolean) As UIElement
		If Me.Layout Is Nothing OrElse Me.Layout.UIElement Is Nothing Then
			Return Nothing
		End If
		Return Me.Layout.UIElement.GetDescendant(GetType(CellUIElementBase), Me)
	End Function

	Private calcReferenceValue As CellReference = Nothing

	''' <summary>
	''' The reference formulas use for this object (made when first asked for).
	''' </summary>
	Friend ReadOnly Property CalcReference() As CellReference
		Get
			If Me.calcReferenceValue Is Nothing Then
				Me.calcReferenceValue = New CellReference(Me)
			End If
			Return Me.calcReferenceValue
		End Get
	End Property

	Friend ReadOnly Property HasCalcReference() As Boolean
		Get
			Return Not Me.calcReferenceValue Is Nothing
		End Get
	End Property

	Friend ReadOnly Property AccessibilityObject() As Global.System.Windows.Forms.AccessibleObject

	''' <summary>
	''' Leaves edit mode without taking the edited text: the cell keeps its value.
	''' </summary>
	Friend Sub CancelUpdate()
		If Me.IsInEditMode Then
			Me.ExitEditMode(True, True)
		End If
	End Sub

	''' <summary>
	''' Whether the cell may be edited (its activation allows it).
	''' </summary>
	Friend ReadOnly Property CanEnterEditMode() As Boolean
		Get
			Return Me.CanBeModified
		End Get
	End Property

	Friend ReadOnly Property CellClickActionResolved() As CellClickAction

	Friend ReadOnly Property CellDisplayStyle() As CellDisplayStyle

	''' <summary>
	''' Writes the value of the text being edited into the cell (and so into the row's list
	''' object). A value the cell refuses (of the wrong type, say) goes to the grid's Error event
	''' when fireDataError is set, the cell keeps its value and cancelled is set. Returns whether
	''' the value was taken. The cell stays in edit mode either way (ExitEditMode leaves it), so
	''' stayInEditMode asks for nothing more.
	''' </summary>
	Friend Function CommitEditValue(ByRef cancelled As Boolean, ByVal fireDataError As Boolean, Optional ByVal stayInEditMode As Boolean = False) As Boolean
		cancelled = False
		Dim element As EmbeddableUIElementBase = If(Me.IsInEditMode, Me.Layout.EmbeddableElementBeingEdited, Nothing)
		If element Is Nothing Then
			Return True
		End If
		Dim newValue As Object = element.Editor.Value
		If Object.Equals(newValue, Me.Value) Then
			Return True
		End If
		Me.inCommitEditValueField = True
		Try
			Me.Value = newValue
		Catch ex As Exception
			cancelled = True
			Dim grid As UltraGrid = Me.OwnerGrid
			If fireDataError AndAlso Not grid Is Nothing Then
				grid.InternalHandleDataError(New DataErrorInfo(ex, newValue, Me.Row, Me, DataErrorSource.CellUpdate, SR.GetString("DataErrorCellUpdateUnableToUpdateValue", ex.Message)))
			End If
			Return False
		Finally
			Me.inCommitEditValueField = False
		End Try
		Me.CellChangeHelper(Me, EventArgs.Empty)
		Return True
	End Function

	Friend ReadOnly Property Editor() As EmbeddableEditorBase

	Friend ReadOnly Property EditorControl() As Object

	''' <summary>
	''' The editor that edits the cell: the one its column resolves for its row.
	''' </summary>
	Friend ReadOnly Property EditorResolved() As EmbeddableEditorBase
		Get
			Return Me.columnValue.GetEditor(Me.Row)
		End Get
	End Property

	''' <summary>
	''' Puts the cell into edit mode: its editor edits the value over the cell where the grid
	''' draws it (the column's editor owner decides whether it may, and makes the cell active).
	''' Returns True when the cell did not go into edit mode.
	''' </summary>
	Friend Function EnterEditMode(Optional ByVal byMouse As Boolean = False, Optional ByVal dontFocus As Boolean = False) As Boolean
		If Me.IsInEditMode Then
			Return False
		End If
		Dim grid As UltraGrid = Me.OwnerGrid
		Dim editor As EmbeddableEditorBase = Me.EditorResolved
		If grid Is Nothing OrElse editor Is Nothing OrElse Not Me.CanEnterEditMode OrElse Not Me.Row.IsStillValid Then
			Return True
		End If

		' The edited element stands for the cell in the grid's active scroll regions.
		Dim cellRect As Rectangle = grid.GetCellRectangle(Me.Row, Me.columnValue)
		Dim regions As New RowColRegionIntersectionUIElement(Me.Layout.UIElement, grid.ActiveRowScrollRegion, grid.ActiveColScrollRegion)
		Dim cellElement As New CellUIElement(regions, Me.columnValue)
		cellElement.InitializeCell(Me.columnValue, Me.Row)
		cellElement.Rect = cellRect
		Dim element As New EmbeddableUIElementBase(cellElement, Me.columnValue.EditorOwnerInfo, editor, cellElement)
		element.Rect = Rectangle.Inflate(cellRect, -1, -1)

		Me.Layout.EmbeddableElementBeingEdited = element
		If Not editor.EnterEditMode(element) Then
			Me.Layout.EmbeddableElementBeingEdited = Nothing
			Return True
		End If
		' A cell with a list to choose from (the column's value list) shows it while edited.
		If editor.SupportsDropDown AndAlso Not Me.Row.GetValueListResolved(Me.columnValue) Is Nothing Then
			editor.DropDown()
		End If
		Return False
	End Function

	''' <summary>
	''' Takes the cell out of edit mode: the edited value is committed unless the edit is
	''' cancelled. Returns True when the cell stays in edit mode (a value it refused, or a
	''' handler kept it), which forceExit does not allow.
	''' </summary>
	Friend Function ExitEditMode(Optional ByVal cancellingEditOperation As Boolean = False, Optional ByVal forceExit As Boolean = False) As Boolean
		If Not Me.IsInEditMode Then
			Return False
		End If
		Dim editor As EmbeddableEditorBase = Me.Layout.EmbeddableElementBeingEdited.Editor
		Me.Layout.CancellingEditOperationFlag = cancellingEditOperation
		Me.Layout.ForceExitEditOperationFlag = forceExit
		If Not editor.ExitEditMode(forceExit, Not cancellingEditOperation) Then
			Me.Layout.CancellingEditOperationFlag = False
			Me.Layout.ForceExitEditOperationFlag = False
			Return True
		End If
		Me.Layout.EmbeddableElementBeingEdited = Nothing
		Dim grid As UltraGrid = Me.OwnerGrid
		If Not grid Is Nothing Then
			grid.Focus()
			grid.Invalidate()
		End If
		Return False
	End Function

	''' <summary>
	''' Closes the list of the cell's editor up.
	''' </summary>
	Friend Sub HideDropDown()
		If Me.IsInEditMode Then
			Me.Layout.EmbeddableElementBeingEdited.Editor.CloseUp()
		End If
	End Sub

	Private inCommitEditValueField As Boolean = False

	Friend ReadOnly Property InCommitEditValue() As Boolean
		Get
			Return Me.inCommitEditValueField
		End Get
	End Property

	Friend Sub InternalOnSubObjectPropChanged(ByVal propChange As Global.Infragistics.Shared.PropChangeInfo)
	End Sub

	Friend Sub InvalidateItem()
	End Sub

	Friend ReadOnly Property IsDisabled() As Boolean

	''' <summary>
	''' Whether the cell's editor is editing it now.
	''' </summary>
	Friend ReadOnly Property IsInEditMode() As Boolean
		Get
			Dim element As EmbeddableUIElementBase = If(Me.Layout Is Nothing, Nothing, Me.Layout.EmbeddableElementBeingEdited)
			Dim cellElement As CellUIElementBase = If(element Is Nothing, Nothing, TryCast(element.OwnerContext, CellUIElementBase))
			Return Not cellElement Is Nothing AndAlso element.Editor.IsInEditMode AndAlso cellElement.Row Is Me.Row AndAlso cellElement.Column Is Me.columnValue
		End Get
	End Property
	Friend Sub SetFocusAndActivate(ByVal value1 As Boolean, ByVal value2 As Boolean, Optional ByVal value3 As Boolean = Nothing)
	End Sub

	''' <summary>
	''' Drops the list of the cell's editor (the column's value list) down under the cell, the
	''' cell going into edit mode first.
	''' </summary>
	Friend Sub ShowDropDown()
		If Me.IsInEditMode OrElse Not Me.EnterEditMode() Then
			Me.Layout.EmbeddableElementBeingEdited.Editor.DropDown()
		End If
	End Sub

	Friend ReadOnly Property Style() As ColumnStyle

	Friend ReadOnly Property StyleResolved() As ColumnStyle

	Friend Sub ToggleCheckBox()
	End Sub

	Friend Sub ToggleDropDown()
		If Me.IsInEditMode AndAlso Me.Layout.EmbeddableElementBeingEdited.Editor.IsDroppedDown Then
			Me.HideDropDown()
		Else
			Me.ShowDropDown()
		End If
	End Sub

	''' <summary>
	''' Leaves edit mode (committing) when the cell is in it, else enters it.
	''' </summary>
	Friend Sub ToggleEditMode()
		If Me.IsInEditMode Then
			Me.ExitEditMode()
		Else
			Me.EnterEditMode()
		End If
	End Sub

	Friend ReadOnly Property ToolTipTextResolved() As String

	Friend ReadOnly Property ValueList() As ValueList

	Friend ReadOnly Property ValueListResolved() As IValueList

	Friend Function HasCell(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property Size() As Size

End Class
