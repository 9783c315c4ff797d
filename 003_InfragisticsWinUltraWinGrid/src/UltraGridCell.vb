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

	Friend Sub CancelUpdate()
	End Sub

	Friend ReadOnly Property CanEnterEditMode() As Boolean

	Friend ReadOnly Property CellClickActionResolved() As CellClickAction

	Friend ReadOnly Property CellDisplayStyle() As CellDisplayStyle

	Friend Function CommitEditValue(ByVal keepEditingMode As Boolean, ByVal value2 As Boolean, Optional ByVal value3 As Boolean = Nothing) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property Editor() As EmbeddableEditorBase

	Friend ReadOnly Property EditorControl() As Object

	Friend ReadOnly Property EditorResolved() As EmbeddableEditorBase

	Friend Function EnterEditMode(Optional ByVal value1 As Boolean = Nothing, Optional ByVal value2 As Boolean = Nothing) As Boolean
		Return Nothing
	End Function

	Friend Function ExitEditMode(Optional ByVal value1 As Boolean = Nothing, Optional ByVal value2 As Boolean = Nothing) As Boolean
		Return Nothing
	End Function

	Friend Sub HideDropDown()
	End Sub

	Friend ReadOnly Property InCommitEditValue() As Boolean

	Friend Sub InternalOnSubObjectPropChanged(ByVal propChange As Global.Infragistics.Shared.PropChangeInfo)
	End Sub

	Friend Sub InvalidateItem()
	End Sub

	Friend ReadOnly Property IsDisabled() As Boolean

	Friend ReadOnly Property IsInEditMode() As Boolean

	Friend Sub SetFocusAndActivate(ByVal value1 As Boolean, ByVal value2 As Boolean, Optional ByVal value3 As Boolean = Nothing)
	End Sub

	Friend Sub ShowDropDown()
	End Sub

	Friend ReadOnly Property Style() As ColumnStyle

	Friend ReadOnly Property StyleResolved() As ColumnStyle

	Friend Sub ToggleCheckBox()
	End Sub

	Friend Sub ToggleDropDown()
	End Sub

	Friend Sub ToggleEditMode()
	End Sub

	Friend ReadOnly Property ToolTipTextResolved() As String

	Friend ReadOnly Property ValueList() As ValueList

	Friend ReadOnly Property ValueListResolved() As IValueList

	Friend Function HasCell(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property Size() As Size

End Class
