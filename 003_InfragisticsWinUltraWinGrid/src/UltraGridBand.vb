''' <summary>
''' A band: the columns of one list of the data source and the settings of its rows. Band 0 holds
''' the root list; a band under a chaptered column (a DataTable relation or a list property of the
''' items) holds the child lists of that column.
''' </summary>
<Serializable()> _
Public Class UltraGridBand
	Inherits KeyedSubObjectBase
	Implements System.Runtime.Serialization.ISerializable

	Friend Const MAX_BAND_DEPTH As Integer = 100
	Friend Const PRE_ROW_SELECTOR_WIDTH As Integer = 4
	Friend Const ROW_SELECTOR_WIDTH As Integer = 18
	Friend Const ROW_SELECTOR_ROW_ICON_WIDTH As Integer = 14

	' Text the filter drop-down shows for its special entries.
	Friend Shared ReadOnly FilterBlanks As String = "(Blanks)"
	Friend Shared ReadOnly FilterNonBlanks As String = "(NonBlanks)"
	Friend Shared ReadOnly FilterCustomText As String = "(Custom)"

	<NonSerialized()> Private bandsValue As BandsCollection = Nothing
	<NonSerialized()> Private parentBandValue As UltraGridBand = Nothing
	<NonSerialized()> Private parentColumnValue As UltraGridColumn = Nothing
	<NonSerialized()> Private bindingManagerValue As BindingManagerBase = Nothing
	Private parentBandKey As String = Nothing
	Private dataMemberValue As String = String.Empty
	Private columnsValue As ColumnsCollection = Nothing
	Private overrideValue As UltraGridOverride = Nothing
	Private sortedColumnsValue As SortedColumnsCollection = Nothing
	Private summariesValue As SummarySettingsCollection = Nothing
	Private columnFiltersValue As ColumnFiltersCollection = Nothing
	Private groupsValue As GroupsCollection = Nothing
	<NonSerialized()> Private headerValue As BandHeader = Nothing
	Private hiddenValue As Boolean = False
	<NonSerialized()> Private columnsVersionValue As Integer = 0
	<NonSerialized()> Friend addedInBandsSerializer As Boolean = False

#Region "Constructors"

	Friend Sub New(ByVal bands As BandsCollection, ByVal key As String)
		MyBase.New(key)
		Me.bandsValue = bands
	End Sub

	''' <summary>
	''' Deserialization constructor: the band's key, columns, sorting, summaries and filters.
	''' </summary>
	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		For Each entry As System.Runtime.Serialization.SerializationEntry In info
			Select Case entry.Name
				Case "Key"
					Me.Key = CStr(entry.Value)
				Case "ParentBandKey"
					Me.parentBandKey = CStr(entry.Value)
				Case "Hidden"
					Me.hiddenValue = CBool(entry.Value)
				Case "Columns"
					Me.columnsValue = CType(entry.Value, ColumnsCollection)
				Case "Summaries"
					Me.summariesValue = CType(entry.Value, SummarySettingsCollection)
				Case "Override"
					Me.overrideValue = CType(entry.Value, UltraGridOverride)
				Case "Tag"
					Me.DeserializeTag(entry)
			End Select
		Next
	End Sub

	Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
		Me.SerializeTag(info)
		info.AddValue("Key", Me.Key)
		If Not Me.ParentBand Is Nothing Then
			info.AddValue("ParentBandKey", Me.ParentBand.Key)
		End If
		If Me.hiddenValue Then
			info.AddValue("Hidden", True)
		End If
		If Not Me.columnsValue Is Nothing AndAlso Me.columnsValue.Count > 0 Then
			info.AddValue("Columns", Me.columnsValue)
		End If
		If Not Me.summariesValue Is Nothing AndAlso Me.summariesValue.Count > 0 Then
			info.AddValue("Summaries", Me.summariesValue)
		End If
		If Not Me.overrideValue Is Nothing Then
			info.AddValue("Override", Me.overrideValue)
		End If
	End Sub

#End Region

#Region "Place in the layout"

	Friend Sub InternalSetBands(ByVal bands As BandsCollection)
		Me.bandsValue = bands
	End Sub

	Friend Sub InternalSetParent(ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn)
		Me.parentBandValue = parentBand
		Me.parentColumnValue = parentColumn
		Me.parentBandKey = If(parentBand Is Nothing, Nothing, parentBand.Key)
	End Sub

	Friend Sub InitializeParentBandPointer(ByVal bands As BandsCollection)
		If Me.parentBandValue Is Nothing AndAlso Not Me.parentBandKey Is Nothing AndAlso bands.Exists(Me.parentBandKey) Then
			Me.parentBandValue = bands(Me.parentBandKey)
		End If
		If Me.parentColumnValue Is Nothing AndAlso Not Me.parentBandValue Is Nothing AndAlso Me.parentBandValue.Columns.Exists(Me.Key) Then
			Me.parentColumnValue = Me.parentBandValue.Columns(Me.Key)
		End If
	End Sub

	Friend Sub InitLayout(ByVal layout As UltraGridLayout)
		If Not Me.columnsValue Is Nothing Then
			Me.columnsValue.InitBand(Me)
		End If
		If Not Me.summariesValue Is Nothing Then
			Me.summariesValue.InitBand(Me)
		End If
	End Sub

	''' <summary>
	''' Takes over the settings of a loaded band: its columns' settings (by key), its summaries,
	''' its override and hidden state.
	''' </summary>
	Friend Sub InitializeFrom(ByVal source As UltraGridBand, ByVal categories As PropertyCategories)
		Me.hiddenValue = source.hiddenValue
		If Not source.columnsValue Is Nothing Then
			Dim position As Integer = 0
			For i As Integer = 0 To source.columnsValue.Count - 1
				Dim loaded As UltraGridColumn = source.columnsValue(i)
				If Me.Columns.Exists(loaded.Key) Then
					Dim column As UltraGridColumn = Me.Columns(loaded.Key)
					column.InitializeFrom(loaded, categories)
					' The loaded order of the columns is kept.
					Me.Columns.MoveTo(column, position)
					position += 1
				End If
			Next
		End If
		If Not source.overrideValue Is Nothing Then
			Me.overrideValue = source.overrideValue
		End If
		If Not source.summariesValue Is Nothing Then
			Me.Summaries.InitializeFrom(source.summariesValue)
		End If
	End Sub

	''' <summary>
	''' The layout the band belongs to.
	''' </summary>
	Public ReadOnly Property Layout() As UltraGridLayout
		Get
			Return If(Me.bandsValue Is Nothing, Nothing, Me.bandsValue.Layout)
		End Get
	End Property

	''' <summary>
	''' The position of the band in the layout's bands.
	''' </summary>
	Public ReadOnly Property Index() As Integer
		Get
			Return If(Me.bandsValue Is Nothing, -1, Me.bandsValue.IndexOf(Me))
		End Get
	End Property

	Public ReadOnly Property ParentBand() As UltraGridBand
		Get
			Return Me.parentBandValue
		End Get
	End Property

	''' <summary>
	''' The chaptered column of the parent band whose values are this band's lists.
	''' </summary>
	Public ReadOnly Property ParentColumn() As UltraGridColumn
		Get
			Return Me.parentColumnValue
		End Get
	End Property

	Friend ReadOnly Property IsRootBand() As Boolean
		Get
			Return Me.parentBandValue Is Nothing
		End Get
	End Property

	''' <summary>
	''' How many bands lie above this one (0 for the root band).
	''' </summary>
	Friend ReadOnly Property HierarchicalLevel() As Integer
		Get
			Dim level As Integer = 0
			Dim band As UltraGridBand = Me.parentBandValue
			Do While Not band Is Nothing
				level += 1
				band = band.parentBandValue
			Loop
			Return level
		End Get
	End Property

	Friend Function IsDescendantOfBand(ByVal band As UltraGridBand) As Boolean
		Dim parent As UltraGridBand = Me.parentBandValue
		Do While Not parent Is Nothing
			If parent Is band Then
				Return True
			End If
			parent = parent.parentBandValue
		Loop
		Return False
	End Function

	Friend Function IsTrivialDescendantOf(ByVal band As UltraGridBand) As Boolean
		Return Me Is band OrElse Me.IsDescendantOfBand(band)
	End Function

	Friend ReadOnly Property IsStillValid() As Boolean
		Get
			Return Not Me.Disposed AndAlso Not Me.bandsValue Is Nothing AndAlso Me.Index >= 0
		End Get
	End Property

	Public Property Hidden() As Boolean
		Get
			Return Me.hiddenValue
		End Get
		Set(ByVal value As Boolean)
			If value <> Me.hiddenValue Then
				Me.hiddenValue = value
				Me.NotifyPropChange(PropertyIds.Hidden)
			End If
		End Set
	End Property

	Friend ReadOnly Property HiddenResolved() As Boolean
		Get
			Return Me.hiddenValue OrElse (Not Me.parentBandValue Is Nothing AndAlso Me.parentBandValue.HiddenResolved)
		End Get
	End Property

	Friend ReadOnly Property Header() As BandHeader
		Get
			If Me.headerValue Is Nothing Then
				Me.headerValue = New BandHeader(Me)
			End If
			Return Me.headerValue
		End Get
	End Property

#End Region

#Region "Binding"

	''' <summary>
	''' The binding manager of the band's list (for a child band: the one of its first list).
	''' </summary>
	Friend ReadOnly Property BindingManager() As BindingManagerBase
		Get
			Return Me.bindingManagerValue
		End Get
	End Property

	Public ReadOnly Property DataMember() As String
		Get
			Return Me.dataMemberValue
		End Get
	End Property

	Friend ReadOnly Property BindingList() As IBindingList
		Get
			Dim cm As CurrencyManager = TryCast(Me.bindingManagerValue, CurrencyManager)
			Return If(cm Is Nothing, Nothing, TryCast(cm.List, IBindingList))
		End Get
	End Property

	Friend ReadOnly Property IsBoundListReadOnly() As Boolean
		Get
			Dim cm As CurrencyManager = TryCast(Me.bindingManagerValue, CurrencyManager)
			Return cm Is Nothing OrElse cm.List Is Nothing OrElse cm.List.IsReadOnly
		End Get
	End Property

	''' <summary>
	''' Binds the band to a list: one bound column for each property of the list's items (the
	''' DataColumns of a table, the public properties of the objects of a list); a chaptered
	''' column (a relation or a list property) brings in its child band. Columns whose property
	''' went away are dropped, columns kept from before keep their settings.
	''' </summary>
	Friend Sub InitListManager(ByVal bindingManager As BindingManagerBase, ByVal dataMember As String, ByVal oldBands As UltraGridBand())
		Me.bindingManagerValue = bindingManager
		Me.dataMemberValue = If(dataMember, String.Empty)

		If Me.IsRootBand AndAlso Me.Key.Length = 0 AndAlso Not bindingManager Is Nothing Then
			Me.Key = Me.GetListName(bindingManager)
		End If

		If bindingManager Is Nothing Then
			Return
		End If

		Dim props As PropertyDescriptorCollection = bindingManager.GetItemProperties()
		Dim seen As New Hashtable(StringComparer.OrdinalIgnoreCase)

		For Each pd As PropertyDescriptor In props
			seen(pd.Name) = pd
			Dim column As UltraGridColumn
			If Me.Columns.Exists(pd.Name) Then
				column = Me.Columns(pd.Name)
			Else
				column = New UltraGridColumn(Me, pd.Name)
				Me.Columns.InternalAdd(column)
				If Not Me.Layout Is Nothing AndAlso NewColumnLoadStyle.Hide = Me.Layout.NewColumnLoadStyle Then
					column.Hidden = True
				End If
			End If
			column.InitPropertyDescriptor(pd, oldBands)
		Next

		' Bound columns whose property is gone are dropped; unbound columns stay.
		For i As Integer = Me.Columns.Count - 1 To 0 Step -1
			Dim column As UltraGridColumn = Me.Columns(i)
			If column.IsBound AndAlso Not seen.ContainsKey(column.Key) Then
				Me.Columns.InternalRemoveColumn(column)
			End If
		Next

		Me.columnsVersionValue += 1
	End Sub

	Private Function GetListName(ByVal bindingManager As BindingManagerBase) As String
		Dim cm As CurrencyManager = TryCast(bindingManager, CurrencyManager)
		Dim typedList As ITypedList = If(cm Is Nothing, Nothing, TryCast(cm.List, ITypedList))
		If Not typedList Is Nothing Then
			Dim name As String = typedList.GetListName(Nothing)
			If Not name Is Nothing Then
				Return name
			End If
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' The list of this band under the given parent row (the root list for band 0).
	''' </summary>
	Friend Function GetList(ByVal parentRow As UltraGridRow) As IList
		If parentRow Is Nothing Then
			Dim cm As CurrencyManager = TryCast(Me.bindingManagerValue, CurrencyManager)
			Return If(cm Is Nothing, Nothing, cm.List)
		End If

		If Me.parentColumnValue Is Nothing OrElse Me.parentColumnValue.PropertyDescriptor Is Nothing OrElse parentRow.ListObject Is Nothing Then
			Return Nothing
		End If
		Dim value As Object = Me.parentColumnValue.PropertyDescriptor.GetValue(parentRow.ListObject)
		Dim listSource As IListSource = TryCast(value, IListSource)
		If Not listSource Is Nothing Then
			Return listSource.GetList()
		End If
		Return TryCast(value, IList)
	End Function

#End Region

#Region "Columns"

	''' <summary>
	''' The band's columns.
	''' </summary>
	Public ReadOnly Property Columns() As ColumnsCollection
		Get
			If Me.columnsValue Is Nothing Then
				Me.columnsValue = New ColumnsCollection(Me)
			End If
			Return Me.columnsValue
		End Get
	End Property

	Friend ReadOnly Property HasColumnsBeenAllocated() As Boolean
		Get
			Return Not Me.columnsValue Is Nothing
		End Get
	End Property

	Friend ReadOnly Property ColumnsVersion() As Integer
		Get
			Return Me.columnsVersionValue
		End Get
	End Property

	''' <summary>
	''' The column a loaded reference (key, else relative index among the bound or unbound
	''' columns) stands for.
	''' </summary>
	Friend Function GetMatchingColumn(ByVal id As SerializedColumnID) As UltraGridColumn
		If id Is Nothing Then
			Return Nothing
		End If
		If Not id.Key Is Nothing AndAlso id.Key.Length > 0 AndAlso Me.Columns.Exists(id.Key) Then
			Return Me.Columns(id.Key)
		End If
		Dim relative As Integer = 0
		For i As Integer = 0 To Me.Columns.Count - 1
			Dim column As UltraGridColumn = Me.Columns(i)
			If column.IsBound = id.Bound Then
				If relative = id.RelativeIndex Then
					Return column
				End If
				relative += 1
			End If
		Next
		Return Nothing
	End Function

	Friend Function GetSerializedColumnId(ByVal column As UltraGridColumn) As SerializedColumnID
		If column Is Nothing Then
			Return Nothing
		End If
		Dim relative As Integer = 0
		For i As Integer = 0 To Me.Columns.Count - 1
			If Me.Columns(i) Is column Then
				Exit For
			End If
			If Me.Columns(i).IsBound = column.IsBound Then
				relative += 1
			End If
		Next
		Return New SerializedColumnID(relative, column.IsBound, column.Key)
	End Function

	''' <summary>
	''' The value a filter compares for the row's cell of the column.
	''' </summary>
	Friend Shared Function GetValueForFilterComparision(ByVal row As UltraGridRow, ByVal column As UltraGridColumn) As Object
		If row Is Nothing OrElse column Is Nothing Then
			Return Nothing
		End If
		Return row.GetCellValue(column)
	End Function

#End Region

#Region "Override"

	''' <summary>
	''' The band's own settings, which take precedence over the layout's Override.
	''' </summary>
	Public ReadOnly Property Override() As UltraGridOverride
		Get
			If Me.overrideValue Is Nothing Then
				Me.overrideValue = New UltraGridOverride()
			End If
			Return Me.overrideValue
		End Get
	End Property

	Friend ReadOnly Property HasOverride() As Boolean
		Get
			Return Not Me.overrideValue Is Nothing
		End Get
	End Property

	Friend ReadOnly Property HeaderClickActionResolved() As HeaderClickAction
		Get
			If Me.HasOverride AndAlso Me.overrideValue.HeaderClickAction <> HeaderClickAction.Default Then
				Return Me.overrideValue.HeaderClickAction
			End If
			If Not Me.Layout Is Nothing AndAlso Me.Layout.HasOverride AndAlso Me.Layout.Override.HeaderClickAction <> HeaderClickAction.Default Then
				Return Me.Layout.Override.HeaderClickAction
			End If
			If Not Me.Layout Is Nothing AndAlso Not Me.Layout.Grid Is Nothing Then
				Return Me.Layout.Grid.HeaderClickActionDefault
			End If
			Return HeaderClickAction.Select
		End Get
	End Property

	''' <summary>
	''' The height of the band's rows: the Override's DefaultRowHeight when set, else one line of
	''' the grid's font with the cell padding around it.
	''' </summary>
	Friend ReadOnly Property RowHeightResolved() As Integer
		Get
			If Me.HasOverride AndAlso Me.overrideValue.DefaultRowHeight > 0 Then
				Return Me.overrideValue.DefaultRowHeight
			End If
			If Not Me.Layout Is Nothing AndAlso Me.Layout.HasOverride AndAlso Me.Layout.Override.DefaultRowHeight > 0 Then
				Return Me.Layout.Override.DefaultRowHeight
			End If
			Dim font As Font = If(Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing, Control.DefaultFont, Me.Layout.Grid.Font)
			Return font.Height + 2 * (Me.CellPaddingResolved + Me.CellSpacingResolved) + 4
		End Get
	End Property
	Friend ReadOnly Property RowFilterModeResolved() As RowFilterMode
		Get
			Return RowFilterMode.AllRowsInBand
		End Get
	End Property

#End Region

#Region "Sorting"

	''' <summary>
	''' The columns the rows are sorted by, first one first.
	''' </summary>
	Public ReadOnly Property SortedColumns() As SortedColumnsCollection
		Get
			If Me.sortedColumnsValue Is Nothing Then
				Me.sortedColumnsValue = New SortedColumnsCollection(Me)
			End If
			Return Me.sortedColumnsValue
		End Get
	End Property

	Friend ReadOnly Property InternalSortedColumns() As SortedColumnsCollection
		Get
			Return Me.sortedColumnsValue
		End Get
	End Property

	Friend ReadOnly Property HasSortedColumns() As Boolean
		Get
			Return Not Me.sortedColumnsValue Is Nothing AndAlso Me.sortedColumnsValue.Count > 0
		End Get
	End Property

	Friend ReadOnly Property HasGroupBySortColumns() As Boolean
		Get
			If Me.sortedColumnsValue Is Nothing Then
				Return False
			End If
			For i As Integer = 0 To Me.sortedColumnsValue.Count - 1
				If Me.sortedColumnsValue(i).IsGroupByColumn Then
					Return True
				End If
			Next
			Return False
		End Get
	End Property

	Friend Sub SetSortedColumn(ByVal column As UltraGridColumn, ByVal sortIndicator As SortIndicator, ByVal clearOthers As Boolean)
		Me.SetSortedColumn(column, sortIndicator, Not clearOthers, clearOthers)
	End Sub

	''' <summary>
	''' Sorts the band by the column (Ascending/Descending) or takes it out of the sort (None);
	''' clearOthers drops the other sorted columns that are not group-by columns.
	''' </summary>
	Friend Sub SetSortedColumn(ByVal column As UltraGridColumn, ByVal sortIndicator As SortIndicator, ByVal addToExisting As Boolean, ByVal clearOthers As Boolean)
		Dim sorted As SortedColumnsCollection = Me.SortedColumns

		If clearOthers Then
			For i As Integer = sorted.Count - 1 To 0 Step -1
				Dim other As UltraGridColumn = sorted(i)
				If Not other Is column AndAlso Not other.IsGroupByColumn Then
					sorted.Remove(i)
					other.InternalSetSortIndicator(SortIndicator.None)
				End If
			Next
		End If

		If SortIndicator.Ascending = sortIndicator OrElse SortIndicator.Descending = sortIndicator Then
			If sorted.GetColumnIndex(column) < 0 Then
				sorted.InternalAddColumn(column)
			End If
		Else
			Dim index As Integer = sorted.GetColumnIndex(column)
			If index >= 0 Then
				sorted.Remove(index)
			End If
		End If

		column.InternalSetSortIndicator(sortIndicator)
		sorted.OnSortChanged()
	End Sub

#End Region

#Region "Summaries and filters"

	''' <summary>
	''' The summaries computed over the band's rows.
	''' </summary>
	Public ReadOnly Property Summaries() As SummarySettingsCollection
		Get
			If Me.summariesValue Is Nothing Then
				Me.summariesValue = New SummarySettingsCollection(Me)
			End If
			Return Me.summariesValue
		End Get
	End Property

	Friend ReadOnly Property HasSummaries() As Boolean
		Get
			Return Not Me.summariesValue Is Nothing AndAlso Me.summariesValue.Count > 0
		End Get
	End Property

	''' <summary>
	''' The filters on the band's columns; a row shows only when it meets every one.
	''' </summary>
	Public ReadOnly Property ColumnFilters() As ColumnFiltersCollection
		Get
			If Me.columnFiltersValue Is Nothing Then
				Me.columnFiltersValue = New ColumnFiltersCollection(Me)
			End If
			Return Me.columnFiltersValue
		End Get
	End Property

	Friend ReadOnly Property HasColumnFilters() As Boolean
		Get
			Return Not Me.columnFiltersValue Is Nothing
		End Get
	End Property

	''' <summary>
	''' Whether the row meets all the filters of the band.
	''' </summary>
	Friend Function MeetsFilterCriteria(ByVal row As UltraGridRow) As Boolean
		If Me.columnFiltersValue Is Nothing Then
			Return True
		End If
		Return Me.columnFiltersValue.MeetsCriteria(row)
	End Function

	Public ReadOnly Property Groups() As GroupsCollection
		Get
			If Me.groupsValue Is Nothing Then
				Me.groupsValue = New GroupsCollection(Me)
			End If
			Return Me.groupsValue
		End Get
	End Property

	Friend ReadOnly Property HasGroups() As Boolean
		Get
			Return Not Me.groupsValue Is Nothing AndAlso Me.groupsValue.Count > 0
		End Get
	End Property

#End Region

	''' <summary>
	''' Whether a saved layout needs the band: it is hidden, has summaries or a column with
	''' settings of its own.
	''' </summary>
	Friend Function ShouldSerialize() As Boolean
		If Me.hiddenValue OrElse Me.HasSummaries Then
			Return True
		End If
		If Not Me.columnsValue Is Nothing Then
			For i As Integer = 0 To Me.columnsValue.Count - 1
				If Me.columnsValue(i).ShouldSerialize() Then
					Return True
				End If
			Next
		End If
		Return False
	End Function
	Protected Overrides Sub OnDispose()
		If Not Me.columnsValue Is Nothing Then
			Me.columnsValue.Dispose()
		End If
		MyBase.OnDispose()
	End Sub

	Private calcReferenceValue As BandReference = Nothing

	''' <summary>
	''' The reference formulas use for this object (made when first asked for).
	''' </summary>
	Friend ReadOnly Property CalcReference() As BandReference
		Get
			If Me.calcReferenceValue Is Nothing Then
				Me.calcReferenceValue = New BandReference(Me)
			End If
			Return Me.calcReferenceValue
		End Get
	End Property

	Friend ReadOnly Property HasCalcReference() As Boolean
		Get
			Return Not Me.calcReferenceValue Is Nothing
		End Get
	End Property

	Friend ReadOnly Property ActualColDisplayLevels() As Integer

	Friend ReadOnly Property AllowColSizingResolved() As AllowColSizing

	Friend ReadOnly Property AllowRowLayoutCellSpanSizingResolved() As GridBagLayoutAllowSpanSizing

	Friend Sub AutoResizeLayoutItem(ByVal column As UltraGridColumn, ByVal parentCollection As RowsCollection)
	End Sub

	Friend ReadOnly Property BorderStyleCellResolved() As Global.Infragistics.Win.UIElementBorderStyle

	Friend ReadOnly Property BorderStyleRowResolved() As Global.Infragistics.Win.UIElementBorderStyle

	Friend Sub BumpGroupByHierarchyVersion()
	End Sub

	Friend Sub BumpMergedCellVersion()
	End Sub

	Friend ReadOnly Property ButtonStyleResolved() As Global.Infragistics.Win.UIElementButtonStyle

	Friend ReadOnly Property CalcReferenceName() As String

	Friend Function CalculateRequiredCardAreaWidth(ByVal maxColumns As Integer) As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property CardLabelHeightDefault() As Object

	Friend ReadOnly Property CardScrollbarAccessibilityObject() As Global.System.Windows.Forms.AccessibleObject

	Friend ReadOnly Property CardSettings() As Object

	Friend ReadOnly Property CardView() As Boolean

	Friend ReadOnly Property CellMultiLineResolved() As DefaultableBoolean

	Friend ReadOnly Property CellPaddingResolved() As Integer

	Friend ReadOnly Property CellSpacingResolved() As Integer

	Friend Sub ClearCachedHeaderFontHeights()
	End Sub

	Friend Sub ClearCachedHeightValues()
	End Sub

	Friend Sub ClearGroupByColumns()
	End Sub

	Friend ReadOnly Property ColHeadersAccessibilityObject() As Global.System.Windows.Forms.AccessibleObject

	Friend ReadOnly Property ColumnSizingAreaResolved() As Object

	Friend ReadOnly Property FilterClearButtonLocationResolved() As FilterClearButtonLocation

	Friend ReadOnly Property FixedCellSeparatorColorResolved() As Color

	Friend ReadOnly Property FixedRowIndicatorResolved() As FixedRowIndicator

	Friend ReadOnly Property FixedRowsLimitResolved() As Integer

	Friend ReadOnly Property FixedRowSortOrderResolved() As Object

	Friend ReadOnly Property FixedRowStyleResolved() As FixedRowStyle

	Friend ReadOnly Property FormulaRowIndexSourceResolved() As FormulaRowIndexSource

	Friend Function GetBLOverrideAppearanceFontHeight(ByVal filterOperatorAppearance As Global.Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex) As Integer
		Return Nothing
	End Function

	Friend Sub GetLayoutItemResizeRange(ByVal column As UltraGridColumn, ByVal value2 As Size, ByVal deltaLeft As Integer, ByVal deltaRight As Integer, ByVal deltaUp As Integer, ByVal deltaDown As Integer)
	End Sub

	Friend Function GetOrigin(Optional ByVal preRowArea As BandOrigin = Nothing) As Integer
		Return Nothing
	End Function

	''' <summary>
	''' The band's shown columns (not hidden, not chaptered) in their visible order.
	''' </summary>
	Friend Function GetOrderedVisibleColumns() As List(Of UltraGridColumn)
		Dim ordered As New List(Of UltraGridColumn)
		For i As Integer = 0 To Me.Columns.Count - 1
			If Not Me.Columns(i).Hidden AndAlso Not Me.Columns(i).IsChaptered Then
				ordered.Add(Me.Columns(i))
			End If
		Next
		ordered.Sort(Function(a, b) If(a.Header.VisiblePosition <> b.Header.VisiblePosition, a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition), a.Index.CompareTo(b.Index)))
		Return ordered
	End Function

	''' <summary>
	''' The shown column that is first, last, next to or before the column (NavigateType);
	''' Nothing past the ends.
	''' </summary>
	Friend Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, ByVal navType As Object, ByVal value3 As Boolean) As UltraGridColumn
		Dim ordered As List(Of UltraGridColumn) = Me.GetOrderedVisibleColumns()
		If ordered.Count = 0 Then
			Return Nothing
		End If
		Dim index As Integer = ordered.IndexOf(column)
		Select Case CType(navType, NavigateType)
			Case NavigateType.First
				Return ordered(0)
			Case NavigateType.Last
				Return ordered(ordered.Count - 1)
			Case NavigateType.Next
				Return If(index >= 0 AndAlso index + 1 < ordered.Count, ordered(index + 1), Nothing)
			Case NavigateType.Prev
				Return If(index > 0, ordered(index - 1), Nothing)
		End Select
		Return Nothing
	End Function

	Friend Function GetRowSelectorNumberWidth() As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property GroupsDisplayed() As Boolean

	Friend ReadOnly Property HeaderLayoutManager() As Object

	Friend ReadOnly Property LevelCount() As Integer

	Friend Shared Function MapToNavigateType(ByVal relation As VisibleRelation) As Object
		Return Nothing
	End Function

	Friend Property NormalizedCalcReferenceName() As String

	Friend ReadOnly Property OrderedColumnHeaders() As Object

	Friend Sub Reset()
	End Sub

	Friend Sub ResetAutoFit_ColumnLastAdjustmentFullyAppliedToIndex()
	End Sub

	Friend Sub ResizeLayoutItem(ByVal column As UltraGridColumn, ByVal value2 As Size, ByVal delta As Point)
	End Sub

	Friend ReadOnly Property RowLayoutManager() As Object

	Friend ReadOnly Property RowSelectorExtent() As Integer

	Friend ReadOnly Property SummaryLayoutManager() As Object

	Friend ReadOnly Property SupportsDataErrorInfoOnRowsResolved() As Boolean

	Friend ReadOnly Property UseRowLayoutResolved() As Boolean

	Friend Sub ValidateColumnCardFontCache()
	End Sub

	Friend Sub AddSwapDropdownFixUnfixItem(ByVal swapDropDown As Global.Infragistics.Win.ValueList, ByVal header As ColumnHeader)
	End Sub

	Friend Sub AdjustWidthDuringColSynch(ByVal adjustment As Integer)
	End Sub

	Friend ReadOnly Property AllowAddNewResolved() As AllowAddNew

	Friend ReadOnly Property AllowColSwappingResolved() As AllowColSwapping

	Friend ReadOnly Property AllowGroupByResolved() As DefaultableBoolean

	Friend ReadOnly Property AllowRowFilteringResolved() As Global.Infragistics.Win.DefaultableBoolean

	Friend ReadOnly Property AllowRowLayoutColMovingResolved() As Global.Infragistics.Win.Layout.GridBagLayoutAllowMoving

	Friend ReadOnly Property AllowRowLayoutLabelSpanSizingResolved() As Global.Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing

	Friend ReadOnly Property AllowRowSummariesResolved() As AllowRowSummaries

	''' <summary>
	''' Whether the band's cells may be edited: the band's override says, else the layout's
	''' (True unless set otherwise).
	''' </summary>
	Friend ReadOnly Property AllowUpdateResolved() As DefaultableBoolean
		Get
			If Me.HasOverride AndAlso Me.overrideValue.ShouldSerializeAllowUpdate() Then
				Return Me.overrideValue.AllowUpdate
			End If
			Return If(Me.Layout Is Nothing, DefaultableBoolean.True, Me.Layout.AllowUpdateDefault)
		End Get
	End Property

	Friend ReadOnly Property AreColumnHeadersInSeparateLayoutArea() As Boolean

	Friend Function AreFixedHeadersAllowed(ByVal scrollRegion As ColScrollRegion) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property BorderStyleFilterOperatorResolved() As Global.Infragistics.Win.UIElementBorderStyle

	Friend Sub BumpFixedHeadersVerifyVersion(Optional ByVal value1 As Boolean = Nothing)
	End Sub

	Friend Property CellClickActionResolved() As CellClickAction

	Friend ReadOnly Property ColHeadersVisibleResolved() As Boolean

	Friend ReadOnly Property ColumnAutoSizeModeResolved() As ColumnAutoSizeMode

	Friend ReadOnly Property ColWidthResolved() As Integer

	Friend Sub DirtyRowLayoutCachedInfo()
	End Sub

	Friend Function GetColumnHeaderHeight() As Integer
		Return Nothing
	End Function

	Friend Function GetFirstNonFixedHeader(ByVal activeRegion As ColScrollRegion) As HeaderBase
		Return Nothing
	End Function

	Friend Function GetFirstVisibleCol(ByVal activeColScrollRegion As ColScrollRegion, ByVal value2 As Boolean) As UltraGridColumn
		Return Me.GetRelatedVisibleCol(Nothing, NavigateType.First, False)
	End Function

	Friend Function GetLastVisibleCol(ByVal activeColScrollRegion As ColScrollRegion, ByVal value2 As Boolean) As UltraGridColumn
		Return Me.GetRelatedVisibleCol(Nothing, NavigateType.Last, False)
	End Function

	Friend Function GetSyncPosition(ByVal value1 As UltraGridColumn) As Integer
		Return Nothing
	End Function

	Friend Function GetTotalHeaderHeight(Optional ByVal firstVisibleRowHasNoSpacing As Boolean = Nothing) As Integer
		Return Nothing
	End Function

	Friend Function GetVisiblePosition(ByVal value1 As UltraGridColumn) As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property HeaderBorderThickness() As Integer

	Friend ReadOnly Property HeaderStyleResolved() As Object

	Friend Sub InternalAddNew()
	End Sub

	Friend Function IsHeaderFixed(ByVal activeRegion As ColScrollRegion, ByVal targetHeader As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property LayoutOrderedVisibleColumnHeadersVertical() As HeadersCollection

	Friend Sub LoadFilterValueListHelper(ByVal filterDropDown As Global.Infragistics.Win.ValueList, ByVal value2 As RowsCollection, ByVal filterCol As UltraGridColumn, ByVal value4 As Boolean, Optional ByVal value5 As Boolean = Nothing)
	End Sub

	Friend Sub MergeBLOverrideAppearances(ByVal appData As Global.Infragistics.Win.AppearanceData, ByVal flags As Global.Infragistics.Win.AppearancePropFlags, ByVal filterOperatorAppearance As Global.Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex)
	End Sub

	Friend ReadOnly Property MinRows() As Integer

	Friend ReadOnly Property OrderedHeaders() As HeadersCollection

	Friend ReadOnly Property OriginAdjustmentDuringColSynch() As Object

	Friend ReadOnly Property PreRowAreaExtent() As Integer

	Friend Sub ResolveAppearance(ByVal appData As Global.Infragistics.Win.AppearanceData, ByVal context As ResolveAppearanceContext)
	End Sub

	Friend Sub ResolveFilterClearButtonAppearance(ByVal appData As Global.Infragistics.Win.AppearanceData, ByVal flags As Global.Infragistics.Win.AppearancePropFlags)
	End Sub

	Friend ReadOnly Property RowLayoutCellNavigationVerticalResolved() As Object

	Friend ReadOnly Property RowSelectorHeaderStyleResolved() As RowSelectorHeaderStyle

	Friend Sub SetVisiblePosition(ByVal value1 As UltraGridColumn, ByVal newVisPos As Integer, ByVal posChanged As Boolean)
	End Sub

	Friend ReadOnly Property SupportsDataErrorInfoOnCellsResolved() As Boolean

	Friend ReadOnly Property TipStyleCellResolved() As TipStyle

	Friend ReadOnly Property UseFixedHeaders() As Boolean

	Friend ReadOnly Property WrapHeaderTextResolved() As Boolean

	''' <summary>
	''' Whether the band's rows may be deleted: the band's override says, else the layout's
	''' (True unless set otherwise).
	''' </summary>
	Friend ReadOnly Property AllowDelete() As Boolean
		Get
			If Me.HasOverride AndAlso Me.overrideValue.ShouldSerializeAllowDelete() Then
				Return DefaultableBoolean.False <> Me.overrideValue.AllowDelete
			End If
			Return Me.Layout Is Nothing OrElse DefaultableBoolean.False <> Me.Layout.AllowDeleteDefault
		End Get
	End Property

	Friend ReadOnly Property BorderStyleFilterCellResolved() As Global.Infragistics.Win.UIElementBorderStyle

	Friend ReadOnly Property BorderStyleFilterRowResolved() As Global.Infragistics.Win.UIElementBorderStyle

	Friend ReadOnly Property BorderStyleSummaryFooterCaptionResolved() As UIElementBorderStyle

	Friend ReadOnly Property BorderStyleSummaryValueResolved() As UIElementBorderStyle

	Friend Sub BuildSynchronizedColLists(ByVal value1 As Object)
	End Sub

	Friend Function CalcGroupByRowIndent(ByVal parentCollection As RowsCollection) As Integer
		Return Nothing
	End Function

	Friend Function CalcGroupBySummariesIndent(ByVal rows As RowsCollection) As Integer
		Return Nothing
	End Function

	Friend Function CreateGridBagLayoutManager() As GridBagLayoutManager
		Return Nothing
	End Function

	Friend ReadOnly Property FilterRowPromptResolved() As String

	Friend ReadOnly Property FilterRowSpacingAfterDefault() As Integer

	Friend ReadOnly Property FilterRowSpacingBeforeDefault() As Integer

	Friend Function GetCachedLayoutContainerCalcSize() As Size
		Return Nothing
	End Function

	Friend Function GetFixedHeadersExtent(ByVal scrollRegion As ColScrollRegion) As Integer
		Return Nothing
	End Function

	Friend Function GetMinRowHeight() As Integer
		Return Nothing
	End Function

	Friend Function GetSpecialRowSeparatorResolved(ByVal value1 As UltraGridFilterRow) As Object
		Return Nothing
	End Function

	Friend Function GetSummaryLayoutManager(ByVal sumDisplayAreaContext As SummaryDisplayAreaContext) As LayoutManagerBase
		Return Nothing
	End Function

	Friend ReadOnly Property GroupByColumnsHiddenResolved() As Boolean

	Friend Function HasFixedHeaders(ByVal scrollRegion As ColScrollRegion) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property RowLayoutCacheVersion() As Integer

	Friend ReadOnly Property RowSpacingAfterDefault() As Object

	Friend ReadOnly Property RowSpacingBeforeDefault() As Object

	Friend ReadOnly Property SummaryFooterCaptionVisibleResolved() As Boolean

	Friend Function UseFixedHeadersResolved(ByVal scrollRegion As ColScrollRegion) As Boolean
		Return Nothing
	End Function

	Friend Sub VerifyRowLayoutCache()
	End Sub

	Friend ReadOnly Property AllowGroupMovingResolved() As AllowGroupMoving

	Friend Function GetOrderedGroupHeadersClone() As ArrayList
		Return Nothing
	End Function

	Friend Sub SetOrderedGroups(ByVal orderedGroupHeaders As Global.System.Collections.ArrayList, ByVal value2 As HeaderBase())
	End Sub

End Class
