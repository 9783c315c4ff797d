''' <summary>
''' A row: one object of the band's list (a DataRowView, an item of a list). Its cells read and
''' write their values through the column's property on that object; its child rows are the
''' lists of its chaptered columns.
''' </summary>
Public Class UltraGridRow
	Inherits GridItemBase

	Private ReadOnly bandValue As UltraGridBand
	Private parentCollectionValue As RowsCollection
	Private listObjectValue As Object = Nothing
	Private listIndexValue As Integer = -1
	Private cellsValue As CellsCollection = Nothing
	Private childBandsValue As ChildBandsCollection = Nothing
	Private hiddenValue As Boolean = False
	Private expandedValue As Boolean = False
	Private selectedValue As Boolean = False
	Private dataChangedValue As Boolean = False

	Friend Sub New(ByVal band As UltraGridBand, ByVal parentCollection As RowsCollection)
		Me.bandValue = band
		Me.parentCollectionValue = parentCollection
	End Sub

	''' <summary>
	''' A row of the list object of the rows collection's band.
	''' </summary>
	Friend Sub New(ByVal parentCollection As RowsCollection, ByVal listObject As Object)
		Me.New(parentCollection.Band, parentCollection)
		Me.listObjectValue = listObject
	End Sub

#Region "Place"

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Friend ReadOnly Property BandInternal() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return If(Me.bandValue Is Nothing, Nothing, Me.bandValue.Layout)
		End Get
	End Property

	''' <summary>
	''' The rows collection the row belongs to.
	''' </summary>
	Public ReadOnly Property ParentCollection() As RowsCollection
		Get
			Return Me.parentCollectionValue
		End Get
	End Property

	Public ReadOnly Property ParentRow() As UltraGridRow
		Get
			Return If(Me.parentCollectionValue Is Nothing, Nothing, Me.parentCollectionValue.ParentRow)
		End Get
	End Property

	''' <summary>
	''' The object of the list the row stands for.
	''' </summary>
	Public ReadOnly Property ListObject() As Object
		Get
			Return Me.listObjectValue
		End Get
	End Property

	''' <summary>
	''' The position of the row's object in its list.
	''' </summary>
	Public ReadOnly Property ListIndex() As Integer
		Get
			Return Me.listIndexValue
		End Get
	End Property

	Friend Sub InternalSetListIndex(ByVal index As Integer)
		Me.listIndexValue = index
	End Sub

	''' <summary>
	''' The position of the row in its rows collection (in sorted order).
	''' </summary>
	Public ReadOnly Property Index() As Integer
		Get
			Return If(Me.parentCollectionValue Is Nothing, -1, Me.parentCollectionValue.IndexOf(Me))
		End Get
	End Property

	Public ReadOnly Property VisibleIndex() As Integer
		Get
			If Me.parentCollectionValue Is Nothing Then
				Return -1
			End If
			Dim visible As Integer = 0
			For i As Integer = 0 To Me.parentCollectionValue.Count - 1
				Dim row As UltraGridRow = Me.parentCollectionValue(i)
				If row Is Me Then
					Return If(Me.HiddenResolved, -1, visible)
				End If
				If Not row.HiddenResolved Then
					visible += 1
				End If
			Next
			Return -1
		End Get
	End Property

	Friend ReadOnly Property IsStillValid() As Boolean
		Get
			Return Not Me.Disposed AndAlso Not Me.parentCollectionValue Is Nothing AndAlso Not Me.parentCollectionValue.Disposed
		End Get
	End Property

	Friend Function IsDescendantOf(ByVal rows As RowsCollection) As Boolean
		Dim row As UltraGridRow = Me
		Do While Not row Is Nothing
			If row.parentCollectionValue Is rows Then
				Return True
			End If
			row = row.ParentRow
		Loop
		Return False
	End Function

#End Region

#Region "Kinds of row"

	Public Overridable ReadOnly Property IsDataRow() As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overridable ReadOnly Property IsFilterRow() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Overridable ReadOnly Property IsSpecialRow() As Boolean
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property IsGroupByRow() As Boolean
		Get
			Return TypeOf Me Is UltraGridGroupByRow
		End Get
	End Property

	Friend ReadOnly Property IsSummaryRow() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend ReadOnly Property IsAddRow() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend ReadOnly Property IsAddRowFromTemplate() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend ReadOnly Property IsTemplateAddRow() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend ReadOnly Property IsUnModifiedAddRowFromTemplate() As Boolean
		Get
			Return False
		End Get
	End Property

#End Region

#Region "Cells and values"

	''' <summary>
	''' The row's cells, one for each column of the band.
	''' </summary>
	Public ReadOnly Property Cells() As CellsCollection
		Get
			If Me.cellsValue Is Nothing Then
				Me.cellsValue = New CellsCollection(Me)
			End If
			Return Me.cellsValue
		End Get
	End Property

	Friend Function HasCell(ByVal column As UltraGridColumn) As Boolean
		Return Not Me.cellsValue Is Nothing AndAlso Me.cellsValue.HasCell(column)
	End Function

	Friend Function GetCellIfAllocated(ByVal column As UltraGridColumn) As UltraGridCell
		Return If(Me.HasCell(column), Me.cellsValue(column), Nothing)
	End Function

	''' <summary>
	''' Makes the cell of the column (a filter row makes filter cells).
	''' </summary>
	Friend Overridable Function CreateCell(ByVal column As UltraGridColumn) As UltraGridCell
		Return New UltraGridCell(Me.Cells, column)
	End Function

	''' <summary>
	''' The value of the column for this row: read through the column's property from the list
	''' object; an unbound column keeps its value in the cell.
	''' </summary>
	Public Overridable Function GetCellValue(ByVal column As UltraGridColumn) As Object
		If column Is Nothing Then
			Throw New ArgumentNullException("column")
		End If
		If Not column.PropertyDescriptor Is Nothing AndAlso column.IsBound Then
			If Me.listObjectValue Is Nothing Then
				Return Nothing
			End If
			Return column.PropertyDescriptor.GetValue(Me.listObjectValue)
		End If
		Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
		Return If(cell Is Nothing, Nothing, cell.UnboundValue)
	End Function

	''' <summary>
	''' Writes the value of the column to the list object, converted to the column's type; the
	''' sort and the summaries of the rows then follow.
	''' </summary>
	Friend Overridable Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object, ByVal suppressErrorMessagePrompt As Boolean)
		If Not column.PropertyDescriptor Is Nothing AndAlso column.IsBound Then
			Dim pd As PropertyDescriptor = column.PropertyDescriptor
			Dim value As Object = val
			If value Is Nothing OrElse TypeOf value Is DBNull Then
				value = If(TypeOf Me.listObjectValue Is DataRowView, CObj(DBNull.Value), Nothing)
			ElseIf Not pd.PropertyType.IsInstanceOfType(value) Then
				Dim target As Type = If(System.Nullable.GetUnderlyingType(pd.PropertyType), pd.PropertyType)
				value = Convert.ChangeType(value, target, System.Globalization.CultureInfo.CurrentCulture)
			End If
			pd.SetValue(Me.listObjectValue, value)
			Me.dataChangedValue = True
		Else
			Me.Cells(column).UnboundValue = val
		End If

		If Not Me.parentCollectionValue Is Nothing Then
			Me.parentCollectionValue.OnRowValueChanged(Me)
		End If
	End Sub

	''' <summary>
	''' The text of the row's cell of the column (its value formatted by the column).
	''' </summary>
	Public Function GetCellText(ByVal column As UltraGridColumn) As String
		Return Me.Cells(column).Text
	End Function

	Friend Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object)
		Me.SetCellValue(column, val, False)
	End Sub

	''' <summary>
	''' Ends the pending edit of the row's object, so the list takes the new values.
	''' </summary>
	Public Overridable Function Update() As Boolean
		Dim editable As IEditableObject = TryCast(Me.listObjectValue, IEditableObject)
		If Not editable Is Nothing AndAlso Me.dataChangedValue Then
			editable.EndEdit()
		End If
		Me.dataChangedValue = False
		Return True
	End Function

	Public Sub CancelUpdate()
		Dim editable As IEditableObject = TryCast(Me.listObjectValue, IEditableObject)
		If Not editable Is Nothing AndAlso Me.dataChangedValue Then
			editable.CancelEdit()
		End If
		Me.dataChangedValue = False
	End Sub

	Public ReadOnly Property DataChanged() As Boolean
		Get
			Return Me.dataChangedValue
		End Get
	End Property

	Friend Overridable Function IsCellHidden(ByVal column As UltraGridColumn) As Boolean
		Return column.Hidden
	End Function

#End Region


	Friend Sub SetDataChanged(ByVal value As Boolean)
		Me.dataChangedValue = value
	End Sub

	''' <summary>
	''' Redraws the row's cell of the column in every scroll region.
	''' </summary>
	Friend Sub InvalidateCellAllRegions(ByVal column As UltraGridColumn, ByVal recalcRects As Boolean, ByVal invalidateAll As Boolean)
		If Not Me.Layout Is Nothing Then
			Me.Layout.DirtyGridElement()
		End If
	End Sub

	Private rowSpacingBeforeValue As Integer = -1
	Private rowSpacingAfterValue As Integer = -1

	''' <summary>
	''' Space above the row; negative takes the band's default.
	''' </summary>
	Public Property RowSpacingBefore() As Integer
		Get
			Return Me.rowSpacingBeforeValue
		End Get
		Set(ByVal value As Integer)
			Me.rowSpacingBeforeValue = value
		End Set
	End Property

	''' <summary>
	''' Space below the row; negative takes the band's default.
	''' </summary>
	Public Property RowSpacingAfter() As Integer
		Get
			Return Me.rowSpacingAfterValue
		End Get
		Set(ByVal value As Integer)
			Me.rowSpacingAfterValue = value
		End Set
	End Property

	''' <summary>
	''' Whether any column of the band has a filter condition.
	''' </summary>
	Friend ReadOnly Property HasFilters() As Boolean
		Get
			Return Not Me.bandValue Is Nothing AndAlso Me.bandValue.HasColumnFilters AndAlso Me.bandValue.ColumnFilters.HasFilterConditions
		End Get
	End Property
#Region "Shown or not"

	Public Overridable ReadOnly Property Hidden() As Boolean
		Get
			Return Me.hiddenValue
		End Get
	End Property

	Friend ReadOnly Property HiddenInternal() As Boolean
		Get
			Return Me.hiddenValue
		End Get
	End Property

	''' <summary>
	''' Whether the row fails the filters of its band.
	''' </summary>
	Public ReadOnly Property IsFilteredOut() As Boolean
		Get
			If Not Me.IsDataRow OrElse Me.bandValue Is Nothing Then
				Return False
			End If
			Return Not Me.bandValue.MeetsFilterCriteria(Me)
		End Get
	End Property

	Friend ReadOnly Property HiddenResolved() As Boolean
		Get
			Return Me.Hidden OrElse Me.IsFilteredOut OrElse (Not Me.bandValue Is Nothing AndAlso Me.bandValue.HiddenResolved)
		End Get
	End Property

	Public Property Expanded() As Boolean
		Get
			Return Me.expandedValue
		End Get
		Set(ByVal value As Boolean)
			Me.expandedValue = value
		End Set
	End Property

	Friend ReadOnly Property IsExpanded() As Boolean
		Get
			Return Me.expandedValue
		End Get
	End Property

	Friend ReadOnly Property AllAncestorsExpanded() As Boolean
		Get
			Dim parent As UltraGridRow = Me.ParentRow
			Do While Not parent Is Nothing
				If Not parent.expandedValue Then
					Return False
				End If
				parent = parent.ParentRow
			Loop
			Return True
		End Get
	End Property

	''' <summary>
	''' Whether the row is selected; a row of a grid is in (or leaves) the grid's Selected rows,
	''' and the grid raises AfterSelectChange.
	''' </summary>
	Public Property Selected() As Boolean
		Get
			Return Me.selectedValue
		End Get
		Set(ByVal value As Boolean)
			If value = Me.selectedValue Then
				Return
			End If
			Me.selectedValue = value
			Dim grid As UltraGrid = If(Me.Layout Is Nothing, Nothing, TryCast(Me.Layout.Grid, UltraGrid))
			If grid Is Nothing Then
				Return
			End If
			If value Then
				grid.Selected.Rows.Add(Me)
			Else
				grid.Selected.Rows.Remove(Me)
			End If
			grid.FireEvent(GridEventIds.AfterSelectChange, New AfterSelectChangeEventArgs(GetType(UltraGridRow)))
			grid.Invalidate()
		End Set
	End Property

	Friend Overrides ReadOnly Property IsItemSelected() As Boolean
		Get
			Return Me.selectedValue
		End Get
	End Property

	Friend ReadOnly Property IsActiveRow() As Boolean
		Get
			Return Not Me.Layout Is Nothing AndAlso Not Me.Layout.Grid Is Nothing AndAlso Me.Layout.Grid.ActiveRow Is Me
		End Get
	End Property

	Friend ReadOnly Property IsActiveRowInternal() As Boolean
		Get
			Return Not Me.Layout Is Nothing AndAlso Not Me.Layout.Grid Is Nothing AndAlso Me.Layout.Grid.ActiveRowInternal Is Me
		End Get
	End Property

#End Region

#Region "Child rows"

	''' <summary>
	''' The child bands of the row, each with the rows of the row's child list.
	''' </summary>
	Public ReadOnly Property ChildBands() As ChildBandsCollection
		Get
			If Me.childBandsValue Is Nothing Then
				Me.childBandsValue = New ChildBandsCollection(Me)
			End If
			Return Me.childBandsValue
		End Get
	End Property

	Friend Function GetChildRowsCollections() As IList
		Dim list As New ArrayList()
		If Me.bandValue Is Nothing OrElse Me.Layout Is Nothing Then
			Return list
		End If
		Dim bands As BandsCollection = Me.Layout.Bands
		For i As Integer = 0 To bands.Count - 1
			If bands(i).ParentBand Is Me.bandValue Then
				list.Add(Me.ChildBands(bands(i)).Rows)
			End If
		Next
		Return list
	End Function

	Public ReadOnly Property HasChild() As Boolean
		Get
			For Each rows As RowsCollection In Me.GetChildRowsCollections()
				If rows.Count > 0 Then
					Return True
				End If
			Next
			Return False
		End Get
	End Property

#End Region

#Region "Overridable parts of the special rows"

	Public Overridable ReadOnly Property AutoPreviewHeight() As Integer
		Get
			Return 0
		End Get
	End Property

	Friend Overridable Sub FireInitializeRow()
		If Not Me.Layout Is Nothing AndAlso Not Me.Layout.Grid Is Nothing Then
			Me.Layout.Grid.FireInitializeRow(New InitializeRowEventArgs(Me, False))
		End If
	End Sub

	Friend Overridable Sub InternalPositionToRow(ByVal oldPositions As System.Collections.Stack)
	End Sub

	Friend Overridable ReadOnly Property RowScrollTip() As String
		Get
			Return String.Empty
		End Get
	End Property

	Friend Overridable Function GetResolvedCellActivation(ByVal column As UltraGridColumn) As Activation
		Return column.ActivationResolved
	End Function

	Friend Overridable ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
		Get
			Return UIElementBorderStyle.Solid
		End Get
	End Property

	Friend Overridable ReadOnly Property BorderStyleCellResolved() As UIElementBorderStyle
		Get
			Return UIElementBorderStyle.Solid
		End Get
	End Property

	Friend Overridable Function IsUIElementCompatible(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
		Return Not elem Is Nothing
	End Function

	Friend Overridable Function HasSameContext(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
		Return Not elem Is Nothing
	End Function

	Friend Overridable ReadOnly Property RowSelectorExtentResolved() As Integer
		Get
			Return UltraGridBand.ROW_SELECTOR_WIDTH
		End Get
	End Property

	Friend Overridable Sub AdjustUIElementRect(ByRef elemRect As Rectangle)
	End Sub

	Friend Overridable Function CreateRowUIElement(ByVal parent As UIElement) As UIElement
		Return Nothing
	End Function

	Friend Overridable Sub InitializeUIElement(ByVal elem As UIElement)
	End Sub

	Friend Overridable Function GetEditorOwnerInfo(ByVal column As UltraGridColumn) As GridEmbeddableEditorOwnerInfoBase
		Return column.EditorOwnerInfo
	End Function

	Friend Overridable Function GetEditorResolved(ByVal column As UltraGridColumn) As EmbeddableEditorBase
		Return column.Editor
	End Function

	Friend Overridable Function GetValueListResolved(ByVal column As UltraGridColumn) As IValueList
		Return column.ValueList
	End Function

	Friend Overridable Sub OnActiveStateChanged(ByVal activated As Boolean)
	End Sub

	Friend Overridable ReadOnly Property FixedResolvedLocation() As FixedRowStyle
		Get
			Return FixedRowStyle.Top
		End Get
	End Property

	Friend Overridable ReadOnly Property HasSpecialRowSeparatorBefore() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Overridable ReadOnly Property HasSpecialRowSeparatorAfter() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Overridable ReadOnly Property RowSpacingBeforeResolvedBase() As Integer
		Get
			Return 0
		End Get
	End Property

	Friend Overridable ReadOnly Property RowSpacingAfterResolvedBase() As Integer
		Get
			Return 0
		End Get
	End Property

	Friend ReadOnly Property RowSpacingBeforeResolved() As Integer
		Get
			Return Me.RowSpacingBeforeResolvedBase
		End Get
	End Property

	Friend ReadOnly Property RowSpacingAfterResolved() As Integer
		Get
			Return Me.RowSpacingAfterResolvedBase
		End Get
	End Property

	Friend Overridable ReadOnly Property RowPromptResolved() As String
		Get
			Return String.Empty
		End Get
	End Property

	Friend Overridable ReadOnly Property BaseHeight() As Integer
		Get
			Return 20
		End Get
	End Property

	Friend Overridable ReadOnly Property LayoutManager() As LayoutManagerBase
		Get
			Return Nothing
		End Get
	End Property

#End Region

	Protected Overrides Sub OnDispose()
		If Not Me.cellsValue Is Nothing Then
			Me.cellsValue.Dispose()
		End If
		MyBase.OnDispose()
	End Sub

	''' <summary>
	''' The accessibility object of the row.
	''' </summary>
	Public Class RowAccessibleObject
		Inherits AccessibleObjectWrapper

		Private ReadOnly item As UltraGridRow

		Public Sub New(ByVal item As UltraGridRow)
			Me.item = item
		End Sub

		Public Overrides ReadOnly Property Role() As AccessibleRole
			Get
				Return AccessibleRole.Row
			End Get
		End Property

		Public Overrides Property Name() As String
			Get
				Return Me.item.Index.ToString()
			End Get
			Set(ByVal value As String)
			End Set
		End Property
	End Class

	Private calcReferenceValue As RowReference = Nothing

	''' <summary>
	''' The reference formulas use for this object (made when first asked for).
	''' </summary>
	Friend ReadOnly Property CalcReference() As RowReference
		Get
			If Me.calcReferenceValue Is Nothing Then
				Me.calcReferenceValue = New RowReference(Me)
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

	Friend ReadOnly Property ActivationResolved() As Activation

	Friend ReadOnly Property Appearance() As AppearanceBase

	''' <summary>
	''' Deletes the row's object from the list the row's collection shows (what the list
	''' refuses is thrown to the caller); the collection makes its rows again, as a list
	''' without change notice tells it nothing.
	''' </summary>
	Friend Sub DeleteHelper()
		Dim list As IList = Me.Band.GetList(Me.ParentRow)
		If list Is Nothing OrElse Me.ListIndex < 0 OrElse Me.ListIndex >= list.Count OrElse Not list(Me.ListIndex) Is Me.ListObject Then
			Throw New InvalidOperationException()
		End If
		list.RemoveAt(Me.ListIndex)
		Me.ParentCollection.DirtyRows()
	End Sub

	Friend ReadOnly Property Fixed() As Boolean

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend Function GetBand_0_Row() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetCellActivationResolved(ByVal column As UltraGridColumn) As Activation
		Return Nothing
	End Function

	Friend Sub GetCellRect(ByVal column As UltraGridColumn, ByVal cellRect As Rectangle, ByVal cellAppearance As Global.Infragistics.Win.AppearanceData)
	End Sub

	Friend Function GetChild(ByVal first As ChildRow, ByVal value2 As Object, ByVal specialRows As IncludeRowTypes) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetCrossParentSibling(ByVal value1 As Boolean, ByVal spanBands As Boolean) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetLevelHeight(ByVal displayLevel As Integer) As Integer
		Return Nothing
	End Function

	Friend Function GetLevelOffset(ByVal displayLevel As Integer, ByVal value2 As Boolean) As Integer
		Return Nothing
	End Function

	Friend Function GetNextVisibleRelative(ByVal value1 As Boolean, ByVal value2 As Boolean, ByVal value3 As Boolean) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetNextVisibleRow() As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetPrevVisibleRelative(ByVal value1 As Boolean, ByVal value2 As Boolean, ByVal value3 As Boolean) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetPrevVisibleRow() As UltraGridRow
		Return Nothing
	End Function

	''' <summary>
	''' The first, last, next or previous row of the row's collection, in the order the rows
	''' are shown; Nothing past the ends.
	''' </summary>
	Friend Function GetSibling(ByVal last As SiblingRow, ByVal forward As Boolean, Optional ByVal value3 As Boolean = Nothing, Optional ByVal specialRows As IncludeRowTypes = Nothing) As UltraGridRow
		Dim rows As RowsCollection = Me.parentCollectionValue
		If rows Is Nothing OrElse rows.Count = 0 Then
			Return Nothing
		End If
		Dim index As Integer = rows.IndexOf(Me)
		Select Case last
			Case SiblingRow.First
				Return rows(0)
			Case SiblingRow.Last
				Return rows(rows.Count - 1)
			Case SiblingRow.Next
				Return If(index >= 0 AndAlso index + 1 < rows.Count, rows(index + 1), Nothing)
			Case SiblingRow.Previous
				Return If(index > 0, rows(index - 1), Nothing)
		End Select
		Return Nothing
	End Function

	Friend ReadOnly Property HasAppearance() As Boolean

	Friend Function HasNextSibling(ByVal forward As Boolean, ByVal specialRows As Object, Optional ByVal specialRows2 As IncludeRowTypes = Nothing) As Boolean
		Return Not Me.GetSibling(SiblingRow.Next, forward) Is Nothing
	End Function

	Friend Function HasPrevSibling(ByVal forward As Boolean, ByVal specialRows As Object, Optional ByVal specialRows2 As IncludeRowTypes = Nothing) As Boolean
		Return Not Me.GetSibling(SiblingRow.Previous, forward) Is Nothing
	End Function

	Friend ReadOnly Property HeightInsideRowBorders() As Object

	Friend Sub InternalOnSubObjectPropChanged(ByVal propChange As Global.Infragistics.Shared.PropChangeInfo)
	End Sub

	Friend Sub InvalidateItemAllRegions(Optional ByVal value1 As Boolean = Nothing, Optional ByVal value2 As Boolean = Nothing)
	End Sub

	Friend ReadOnly Property IsCard() As Boolean

	Friend ReadOnly Property IsCardCompressed() As Boolean

	Friend ReadOnly Property IsCardStyleCompressed() As Boolean

	Friend ReadOnly Property IsDisabled() As Boolean

	Friend Sub OnFixedRowIndicatorClicked()
	End Sub

	Friend ReadOnly Property OverallHierarchyLevel() As Integer

	Friend Sub ResolveCellAppearance(ByVal column As UltraGridColumn, ByVal appData As Global.Infragistics.Win.AppearanceData, Optional ByVal flags As Global.Infragistics.Win.AppearancePropFlags = Nothing, Optional ByVal value4 As Boolean = Nothing, Optional ByVal value5 As Boolean = Nothing, Optional ByVal none As ForceActive = Nothing, Optional ByVal value7 As Boolean = Nothing)
	End Sub

	Friend Sub ResolveCellButtonAppearance(ByVal column As UltraGridColumn, ByVal appearance As Global.Infragistics.Win.AppearanceData, ByVal requestedProps As Global.Infragistics.Win.AppearancePropFlags)
	End Sub

	Friend ReadOnly Property ScrollCountInternal() As Integer

	Friend ReadOnly Property TotalHeight() As Integer

	Friend ReadOnly Property IsModifiedAddRowFromTemplate() As Boolean

End Class
