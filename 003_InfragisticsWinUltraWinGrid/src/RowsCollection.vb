''' <summary>
''' The rows of one list of a band: the root list for band 0, for a child band the child list of
''' one parent row. The rows follow the list (they are made again when it changes) and stand in
''' the order of the band's sorted columns, else in list order. Rows that the band's filters
''' reject stay in the collection, hidden (IsFilteredOut).
''' </summary>
Public Class RowsCollection
	Inherits SubObjectsCollectionBase

	''' <summary>
	''' What InternalTraverseRowsHelper calls for each row; returning False stops the walk.
	''' </summary>
	Friend Interface IRowCallback
		Function ProcessRow(ByVal row As UltraGridRow) As Boolean
	End Interface

	Private bandValue As UltraGridBand = Nothing
	Private parentRowValue As UltraGridRow = Nothing
	Private rowsDirty As Boolean = True
	Private verifiedSortVersion As Integer = -1
	Private wasSorted As Boolean = False
	Private hookedList As IBindingList = Nothing
	Private summaryValuesValue As SummaryValuesCollection = Nothing
	Private inSync As Boolean = False

	Friend Sub New()
	End Sub

	Friend Shared Function CreateEmptyRowsCollection() As RowsCollection
		Return New RowsCollection()
	End Function

	''' <summary>
	''' Ties the collection to its band and parent row (Nothing for the root rows).
	''' </summary>
	Friend Sub Initialize(ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow, ByVal unused As Object)
		Me.bandValue = band
		Me.parentRowValue = parentRow
		Me.rowsDirty = True
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	''' <summary>
	''' The row these rows are the children of; Nothing for the root rows.
	''' </summary>
	Public ReadOnly Property ParentRow() As UltraGridRow
		Get
			Return Me.parentRowValue
		End Get
	End Property

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return If(Me.bandValue Is Nothing, Nothing, Me.bandValue.Layout)
		End Get
	End Property

	Friend ReadOnly Property IsRootRowsCollection() As Boolean
		Get
			Return Me.parentRowValue Is Nothing
		End Get
	End Property

	Friend ReadOnly Property TopLevelRowsCollection() As RowsCollection
		Get
			Return Me
		End Get
	End Property

	Friend ReadOnly Property IsGroupByRows() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend ReadOnly Property GroupByColumn() As UltraGridColumn
		Get
			Return Nothing
		End Get
	End Property

	Friend ReadOnly Property IsStillValid() As Boolean
		Get
			Return Not Me.Disposed AndAlso Not Me.bandValue Is Nothing AndAlso Me.bandValue.IsStillValid
		End Get
	End Property

#Region "Following the list"

	''' <summary>
	''' The list changed: the rows are made again when next read.
	''' </summary>
	Friend Sub DirtyRows()
		Me.rowsDirty = True
	End Sub

	Private Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
		Select Case e.ListChangedType
			Case ListChangedType.ItemChanged
				' The row stays; what changed is a value, so the row moves to its sort place and
				' the summaries are brought up to date.
				Dim changed As UltraGridRow = Nothing
				If Not Me.rowsDirty Then
					For Each row As UltraGridRow In Me.List
						If row.ListIndex = e.NewIndex Then
							changed = row
						End If
					Next
				End If
				If changed Is Nothing Then
					Me.verifiedSortVersion = -1
				Else
					Me.MoveRowToCorrectSortOrder(changed)
				End If
				If Not Me.summaryValuesValue Is Nothing Then
					Me.summaryValuesValue.OnDataChanged()
				End If
			Case Else
				Me.rowsDirty = True
				If Not Me.summaryValuesValue Is Nothing Then
					Me.summaryValuesValue.OnDataChanged()
				End If
		End Select
		' The grid draws the rows again.
		If Not Me.Layout Is Nothing Then
			Me.Layout.DirtyGridElement()
		End If
	End Sub

	Private Sub HookList(ByVal list As IList)
		Dim bindingList As IBindingList = TryCast(list, IBindingList)
		If bindingList Is Me.hookedList Then
			Return
		End If
		Me.UnhookList()
		Me.hookedList = bindingList
		If Not bindingList Is Nothing AndAlso bindingList.SupportsChangeNotification Then
			AddHandler bindingList.ListChanged, AddressOf Me.OnListChanged
		End If
	End Sub

	Private Sub UnhookList()
		If Not Me.hookedList Is Nothing Then
			RemoveHandler Me.hookedList.ListChanged, AddressOf Me.OnListChanged
			Me.hookedList = Nothing
		End If
	End Sub

	''' <summary>
	''' Makes the rows again from the list when it changed (a row keeps standing for the same
	''' list object), and sorts them when the sort changed.
	''' </summary>
	Private Sub EnsureInSync()
		If Me.inSync OrElse Me.bandValue Is Nothing Then
			Return
		End If
		Me.inSync = True
		Try
			If Me.rowsDirty Then
				Me.rowsDirty = False
				Dim list As IList = Me.bandValue.GetList(Me.parentRowValue)
				Me.HookList(list)

				Dim old As New Hashtable()
				For Each row As UltraGridRow In Me.List
					If Not row.ListObject Is Nothing AndAlso Not old.ContainsKey(row.ListObject) Then
						old(row.ListObject) = row
					End If
				Next

				Me.List.Clear()
				If Not list Is Nothing Then
					For i As Integer = 0 To list.Count - 1
						Dim listObject As Object = list(i)
						Dim row As UltraGridRow = If(listObject Is Nothing, Nothing, CType(old(listObject), UltraGridRow))
						If row Is Nothing Then
							row = New UltraGridRow(Me, listObject)
						Else
							old.Remove(listObject)
						End If
						row.InternalSetListIndex(i)
						Me.List.Add(row)
					Next
				End If

				For Each row As UltraGridRow In old.Values
					row.Dispose()
				Next

				Me.verifiedSortVersion = -1
			End If

			Dim sortVersion As Integer = If(Me.bandValue.HasSortedColumns, Me.bandValue.SortedColumns.SortVersion, 0)
			If Me.verifiedSortVersion <> sortVersion Then
				Me.verifiedSortVersion = sortVersion
				If Me.bandValue.HasSortedColumns Then
					Me.List.Sort(New RowsSortComparer(Me))
					Me.wasSorted = True
				ElseIf Me.wasSorted Then
					Me.List.Sort(New ListIndexComparer())
					Me.wasSorted = False
				End If
			End If
		Finally
			Me.inSync = False
		End Try
	End Sub

	''' <summary>
	''' Sorts (and filters, which the rows check as they are read) the rows of the band now.
	''' </summary>
	Friend Sub EnsureSortedAndFilteredHelper(ByVal processMode As ProcessMode, ByVal band As UltraGridBand)
		Me.EnsureInSync()
	End Sub

	Friend Sub Refresh(ByVal action As RefreshRow, ByVal fireInitializeRow As Boolean)
		Me.rowsDirty = True
		Me.EnsureInSync()
	End Sub

	Friend Sub InternalClearHelper()
		For Each row As UltraGridRow In Me.List
			row.Dispose()
		Next
		Me.List.Clear()
		Me.rowsDirty = True
	End Sub

	Friend Sub UnBind()
		Me.UnhookList()
		Me.rowsDirty = True
	End Sub

	Protected Overrides Sub OnDispose()
		Me.UnhookList()
		For Each row As UltraGridRow In Me.List
			row.Dispose()
		Next
		Me.List.Clear()
		MyBase.OnDispose()
	End Sub

	Friend Sub FireInitializeRowsCollection()
		If Not Me.Layout Is Nothing AndAlso Not Me.Layout.Grid Is Nothing Then
			Me.Layout.Grid.FireCommonEvent(CommonEventIds.InitializeRowsCollection, New InitializeRowsCollectionEventArgs(Me), True)
		End If
	End Sub

#End Region

#Region "Reading the rows"

	Public Overrides ReadOnly Property Count() As Integer
		Get
			Me.EnsureInSync()
			Return MyBase.Count
		End Get
	End Property

	Public Overrides Function GetItem(ByVal index As Integer) As Object
		Me.EnsureInSync()
		Return MyBase.GetItem(index)
	End Function

	Friend Overloads Function GetItem(ByVal index As Integer, ByVal create As Boolean) As UltraGridRow
		Return CType(Me.GetItem(index), UltraGridRow)
	End Function

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
		Get
			Return CType(Me.GetItem(index), UltraGridRow)
		End Get
	End Property

	Public Overrides Function IndexOf(ByVal obj As Object) As Integer
		Me.EnsureInSync()
		Return MyBase.IndexOf(obj)
	End Function

	Protected Overrides Function CreateArray() As Object()
		Return New UltraGridRow(MyBase.Count - 1) {}
	End Function

	Friend Function ToArray(ByVal create As Boolean) As UltraGridRow()
		Me.EnsureInSync()
		Return CType(Me.All, UltraGridRow())
	End Function

	''' <summary>
	''' The rows in list order.
	''' </summary>
	Friend ReadOnly Property UnSortedActualRows() As RowsCollection
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' How many rows are shown (not hidden, not filtered out).
	''' </summary>
	Public ReadOnly Property VisibleRowCount() As Integer
		Get
			Return Me.CountRows(Function(row As UltraGridRow) Not row.HiddenResolved)
		End Get
	End Property

	''' <summary>
	''' How many rows meet the band's filters.
	''' </summary>
	Public ReadOnly Property FilteredInRowCount() As Integer
		Get
			Return Me.CountRows(Function(row As UltraGridRow) Not row.IsFilteredOut)
		End Get
	End Property

	Private Function CountRows(ByVal test As Func(Of UltraGridRow, Boolean)) As Integer
		Dim count As Integer = 0
		For i As Integer = 0 To Me.Count - 1
			If test(Me(i)) Then
				count += 1
			End If
		Next
		Return count
	End Function

	Friend Function GetFirstVisibleRow() As UltraGridRow
		For i As Integer = 0 To Me.Count - 1
			If Not Me(i).HiddenResolved Then
				Return Me(i)
			End If
		Next
		Return Nothing
	End Function

	Friend Function GetLastVisibleRow() As UltraGridRow
		For i As Integer = Me.Count - 1 To 0 Step -1
			If Not Me(i).HiddenResolved Then
				Return Me(i)
			End If
		Next
		Return Nothing
	End Function

	Friend Function GetRowAtVisibleIndex(ByVal visibleIndex As Integer) As UltraGridRow
		Dim visible As Integer = 0
		For i As Integer = 0 To Me.Count - 1
			If Not Me(i).HiddenResolved Then
				If visible = visibleIndex Then
					Return Me(i)
				End If
				visible += 1
			End If
		Next
		Return Nothing
	End Function

	Friend Function GetRowAtVisibleIndexOffset(ByVal row As UltraGridRow, ByVal offset As Integer) As UltraGridRow
		Dim index As Integer = Me.IndexOf(row) + offset
		Do While index >= 0 AndAlso index < Me.Count
			If Not Me(index).HiddenResolved Then
				Return Me(index)
			End If
			index += Math.Sign(offset)
		Loop
		Return Nothing
	End Function

	''' <summary>
	''' The summary values over these rows, one for each summary of the band.
	''' </summary>
	Public ReadOnly Property SummaryValues() As SummaryValuesCollection
		Get
			If Me.summaryValuesValue Is Nothing Then
				Me.summaryValuesValue = New SummaryValuesCollection(Me)
			End If
			Return Me.summaryValuesValue
		End Get
	End Property

	''' <summary>
	''' A value of a row changed: the sort and the summaries follow.
	''' </summary>
	Friend Sub OnRowValueChanged(ByVal row As UltraGridRow)
		Me.verifiedSortVersion = -1
		If Not Me.summaryValuesValue Is Nothing Then
			Me.summaryValuesValue.OnDataChanged()
		End If
	End Sub

	Friend verifiedSpecialRowsCacheVersion As Integer = 0

	Friend ReadOnly Property SupportsFixedRows() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Function GetRowAtScrollIndex(ByVal scrollIndex As Integer) As UltraGridRow
		Return Me.GetRowAtVisibleIndex(scrollIndex)
	End Function

	Private filterRowValue As UltraGridFilterRow = Nothing

	''' <summary>
	''' The filter row of these rows: what is typed into its cells filters the rows.
	''' </summary>
	Public ReadOnly Property FilterRow() As UltraGridFilterRow
		Get
			If Me.filterRowValue Is Nothing Then
				Me.filterRowValue = New UltraGridFilterRow(Me)
			End If
			Return Me.filterRowValue
		End Get
	End Property
	Friend ReadOnly Property ActiveColumnFiltersForceAllocation() As ColumnFiltersCollection
		Get
			Return Me.bandValue.ColumnFilters
		End Get
	End Property

	''' <summary>
	''' Calls the callback for each row of the given band (all bands if Nothing) under these
	''' rows; recursive walks into the child rows.
	''' </summary>
	Friend Sub InternalTraverseRowsHelper(ByVal band As UltraGridBand, ByVal callback As IRowCallback, ByVal recursive As Boolean, ByVal includeAllRows As Boolean)
		Me.TraverseRows(band, callback, recursive)
	End Sub

	Friend Sub InternalTraverseRowsHelper(ByVal callback As IRowCallback, ByVal recursive As Boolean, ByVal includeAllRows As Boolean)
		Me.TraverseRows(Nothing, callback, recursive)
	End Sub

	Private Function TraverseRows(ByVal band As UltraGridBand, ByVal callback As IRowCallback, ByVal recursive As Boolean) As Boolean
		For i As Integer = 0 To Me.Count - 1
			Dim row As UltraGridRow = Me(i)
			If band Is Nothing OrElse row.Band Is band Then
				If Not callback.ProcessRow(row) Then
					Return False
				End If
			End If
			If recursive AndAlso (band Is Nothing OrElse Not row.Band Is band) Then
				For Each childRows As RowsCollection In row.GetChildRowsCollections()
					If Not childRows.TraverseRows(band, callback, recursive) Then
						Return False
					End If
				Next
			End If
		Next
		Return True
	End Function

#End Region

#Region "Comparers"

	''' <summary>
	''' Orders rows by the sorted columns of their band, each ascending or descending as its
	''' SortIndicator says; rows that compare equal keep their list order.
	''' </summary>
	Friend Class RowsSortComparer
		Implements IComparer

		Private ReadOnly rows As RowsCollection

		Friend Sub New(ByVal rows As RowsCollection)
			Me.rows = rows
		End Sub

		Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
			Dim row1 As UltraGridRow = CType(x, UltraGridRow)
			Dim row2 As UltraGridRow = CType(y, UltraGridRow)
			Dim sorted As SortedColumnsCollection = Me.rows.Band.InternalSortedColumns
			If Not sorted Is Nothing Then
				For i As Integer = 0 To sorted.Count - 1
					Dim column As UltraGridColumn = sorted(i)
					Dim result As Integer = RowsSortComparer.DefaultCompare(row1.GetCellValue(column), row2.GetCellValue(column), False, False)
					If result <> 0 Then
						Return If(SortIndicator.Descending = column.SortIndicator, -result, result)
					End If
				Next
			End If
			Return row1.ListIndex.CompareTo(row2.ListIndex)
		End Function

		''' <summary>
		''' Compares two cell values: Nothing and DBNull come first (before empty strings when
		''' blanksFirst is False they count as equal to them), numbers by value, strings by
		''' text (ignoreCase), other comparables by themselves, the rest by their text.
		''' </summary>
		Friend Shared Function DefaultCompare(ByVal val1 As Object, ByVal val2 As Object, ByVal blanksEqualEmpty As Boolean, ByVal ignoreCase As Boolean) As Integer
			Dim null1 As Boolean = val1 Is Nothing OrElse TypeOf val1 Is DBNull
			Dim null2 As Boolean = val2 Is Nothing OrElse TypeOf val2 Is DBNull
			If null1 OrElse null2 Then
				If null1 AndAlso null2 Then
					Return 0
				End If
				Return If(null1, -1, 1)
			End If

			If TypeOf val1 Is String OrElse TypeOf val2 Is String Then
				If TypeOf val1 Is String AndAlso TypeOf val2 Is String Then
					Return String.Compare(CStr(val1), CStr(val2), ignoreCase, System.Globalization.CultureInfo.CurrentCulture)
				End If
			End If

			If RowsSortComparer.IsNumber(val1) AndAlso RowsSortComparer.IsNumber(val2) Then
				Return Convert.ToDecimal(val1).CompareTo(Convert.ToDecimal(val2))
			End If

			If val1.GetType() Is val2.GetType() AndAlso TypeOf val1 Is IComparable Then
				Return CType(val1, IComparable).CompareTo(val2)
			End If

			Return String.Compare(val1.ToString(), val2.ToString(), ignoreCase, System.Globalization.CultureInfo.CurrentCulture)
		End Function

		Private Shared Function IsNumber(ByVal value As Object) As Boolean
			Select Case Type.GetTypeCode(value.GetType())
				Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, _
					TypeCode.Int64, TypeCode.UInt64, TypeCode.Decimal
					Return True
				Case TypeCode.Single, TypeCode.Double
					Dim d As Double = Convert.ToDouble(value)
					Return Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d) AndAlso Math.Abs(d) < 7.9E+28
			End Select
			Return False
		End Function
	End Class

	''' <summary>
	''' The layout's list-order comparer, under the name the calc references use.
	''' </summary>
	Friend Class ListIndexComparer
		Inherits UltraGridLayout.ListIndexComparer
	End Class

#End Region

	Private calcReferenceValue As RowsCollectionReference = Nothing

	''' <summary>
	''' The reference formulas use for this object (made when first asked for).
	''' </summary>
	Friend ReadOnly Property CalcReference() As RowsCollectionReference
		Get
			If Me.calcReferenceValue Is Nothing Then
				Me.calcReferenceValue = New RowsCollectionReference(Me)
			End If
			Return Me.calcReferenceValue
		End Get
	End Property

	Friend ReadOnly Property HasCalcReference() As Boolean
		Get
			Return Not Me.calcReferenceValue Is Nothing
		End Get
	End Property

	Friend Function HasFixedRows(ByVal value1 As Boolean) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property IsPotentiallyVisibleOnScreen() As Boolean

	Friend Property IsTopLevel() As Boolean

	Friend Sub MoveFixedRowsToProperLocation()
	End Sub

	''' <summary>
	''' Moves the row to where the band's sort puts it among the other rows (list order when
	''' the band is not sorted).
	''' </summary>
	Friend Sub MoveRowToCorrectSortOrder(ByVal row As UltraGridRow)
		Dim index As Integer = Me.List.IndexOf(row)
		If index < 0 Then
			Return
		End If
		Me.List.RemoveAt(index)
		Dim comparer As IComparer = If(Me.bandValue.HasSortedColumns, CType(New RowsSortComparer(Me), IComparer), New ListIndexComparer())
		Dim position As Integer = 0
		While position < Me.List.Count AndAlso comparer.Compare(Me.List(position), row) < 0
			position += 1
		End While
		Me.List.Insert(position, row)
	End Sub

	Friend Shared Sub NotifyCalcManager_ValueChanged(ByVal storedCellValuesRow As Object, Optional ByVal column As UltraGridColumn = Nothing)
	End Sub

	Friend ReadOnly Property TemplateAddRow() As UltraGridRow

	Friend ReadOnly Property TemplateRowLocationDefault() As Object

	Friend ReadOnly Property verifiedGroupByHierarchyBandsVersion() As Integer

	Friend ReadOnly Property VerifyVersion() As Integer

	Friend Sub AddTemplateAddRowToDataList(ByVal value1 As Boolean)
	End Sub

	Friend ReadOnly Property CurrentAddRow() As UltraGridRow

	Friend ReadOnly Property CurrentAddRowModifiedByUser() As Boolean

	Friend Function GetRelatedVisibleCard(ByVal row As UltraGridRow, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridRow
		Return Nothing
	End Function

	Friend Property likelyCellElementIndex() As Integer

	Friend ReadOnly Property MergedCellCache() As Object

	Friend ReadOnly Property ScrollCount() As Integer

	Friend ReadOnly Property TemplateRowLocationResolved() As Object

End Class
