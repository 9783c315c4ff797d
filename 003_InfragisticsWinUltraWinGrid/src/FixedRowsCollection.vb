#Region "Imports"

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel

Imports Infragistics.Shared


#End Region ' Imports

#Region "FixedRowsCollection"

''' <summary>
''' Collection of fixed rows belonging to a RowsCollection object.
''' </summary>
Public Class FixedRowsCollection
	Inherits SubObjectsCollectionBase

#Region "Private Variables"

	' Reference to the parent row collection
	Private parentRowCollection As RowsCollection = Nothing
	''' <summary>
	''' Rows in the order they were added. When over the limit, the oldest are dropped first.
	''' Clear re-sorts rows from this list. Created lazily by RowAddOrder.
	''' </summary>
	Private rowAddOrderList As ArrayList = Nothing

	Private fixedRowsCollectionVersion As Integer = 0
	Private verifiedFixedRowsCollectionVersion As Integer = 0
	Private verifiedGrandVersion As Integer = -1
	Private verifiedRowCollectionVersion As Integer = -1
	Private verifiedSortVersion As Integer = -1

       ' Index of the boundary of the fixed resolved rows.
       '
       Private fixedResolvedBreakIndex As Integer = -1

	' Guards against looping.
	'
	Private inVerifyFixedRows As Boolean = False

#End Region ' Private Variables

#Region "Constructors"

	Friend Sub New(ByVal parentRowCollection As RowsCollection)
		GridUtils.ValidateNull("parentRowCollection", parentRowCollection)

		Me.parentRowCollection = parentRowCollection
	End Sub

#End Region ' Constructors

#Region "Base Class Overrides"

#Region "Properties"

	''' <summary>
	''' Initial capacity of the collection
	''' </summary>
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Protected Overrides ReadOnly Property InitialCapacity() As Integer
		Get
			Return 10
		End Get
	End Property

	''' <summary>
	''' This collection is read only
	''' </summary>
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public Overrides ReadOnly Property IsReadOnly() As Boolean
		Get
			Return True
		End Get
	End Property

#End Region ' Base Class Overrides

#End Region

#Region "Public Methods and Properties"

#Region "Indexes and Counts"

	''' <summary>
	''' Returns the parent RowsCollection object.
	''' </summary>
	Public ReadOnly Property ParentRows() As RowsCollection
		Get
			Return Me.parentRowCollection
		End Get
	End Property

	''' <summary>
	''' Returns the number of fixed rows.
	''' </summary>
	Public Overrides ReadOnly Property Count() As Integer
		Get
			' Verifies first, so pending pruning, limit and sorting are applied before
			' counting.
			Me.VerifyFixedRows()

			Return MyBase.Count
		End Get
	End Property

	''' <summary>
	''' Gets the row at the specified index.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
		Get
			Return CType(Me.GetItem(index), UltraGridRow)
		End Get
	End Property

	''' <summary>
	''' Creates a new array and copies the list into it.
	''' </summary>
	''' <returns>Array copy of the list</returns>
	Protected Overrides Function CreateArray() As Object()
		' VB array bounds are inclusive, so this gives Count slots. An empty collection yields
		' a zero-length array.
		Return CType(New UltraGridRow(Me.Count - 1) {}, UltraGridRow())
	End Function


	Public Overrides Function GetItem(ByVal index As Integer) As Object

		Me.VerifyFixedRows()

		Return MyBase.GetItem(index)
	End Function

#End Region ' Indexes and Counts

#Region "Add"

	''' <summary>
	''' Adds a row to the collection - the row must be added as fixed at the layout level to the appropiate scroll collection before it can be added here.
	''' </summary>
	''' <param name="row">Row to be added</param>
	Public Sub Add(ByVal row As UltraGridRow)
		' Me.Count verifies first, so the end index matches the pruned list.
		Me.Insert(Me.Count, row)
	End Sub

       'Added an overload to add a new row at the top.
       '
       Friend Sub Add(ByVal row As UltraGridRow, ByVal top As Boolean)
           Me.Insert(If(top, 0, Me.Count), row)
       End Sub

	''' <summary>
	''' Inserts a new row into the collection.
	''' </summary>
	''' <param name="index">The location in the collection to insert the new item.</param>
	''' <param name="row">The <see cref="UltraGridRow"/> to be added.</param>
	Public Sub Insert(ByVal index As Int32, ByVal row As UltraGridRow)

		' ValidateRow throws ArgumentException for rows outside the parent collection and for
		' rows that are neither data nor group-by rows. Duplicates are rejected next with
		' InvalidOperationException.
		Me.ValidateRow(row)

		' don't add it twice
		'
		If MyBase.Contains(row) Then
			Throw New InvalidOperationException("Row already exists in the collection.")
		End If

		MyBase.InternalInsert(index, row)

		' Appended even when inserted at index 0, so the add order is independent of the
		' display position.
		Me.RowAddOrder.Add(row)

		' The version is bumped before invalidation and notification, so the next
		' VerifyFixedRows repositions the rows.
		Me.BumpFixedRowsCollectionVersion()

           ' Invalidate the region
           '
		row.InvalidateItemAllRegions(True, True)

		Me.NotifyPropChange(PropertyIds.Add)
	End Sub

#End Region ' Add

#Region "Remove"

	''' <summary>
	''' Removes the specified row from the collection
	''' </summary>
	''' <param name="row">The row to be removed.</param>
	Public Sub Remove(ByVal row As UltraGridRow)
		Dim index As Integer = Me.IndexOf(row)

		If index >= 0 Then
			Me.RemoveAt(index)
		End If
	End Sub

	''' <summary>
	''' Removes the row at the specified index.
	''' </summary>
	''' <param name="index">The index at which the item is located in the list.</param>
	Public Sub RemoveAt(ByVal index As Int32)

		' Item verifies first, so the index refers to the verified list.
		Dim row As UltraGridRow = Me.Item(index)

		MyBase.InternalRemove(index)

		Me.RowAddOrder.Remove(row)

		' Only rows still in the parent collection are re-sorted into place. Rows that left it
		' are untouched.
		If row.ParentCollection Is Me.ParentRows Then
			' sort the row into its correct location
			'
			Me.ParentRows.MoveRowToCorrectSortOrder(row)
		End If

		Me.BumpFixedRowsCollectionVersion()

           ' Invalidate the region
           '
		row.InvalidateItemAllRegions(True, True)

		Me.NotifyPropChange(PropertyIds.Remove)
	End Sub


	''' <summary>
	''' Clears the collection
	''' </summary>
	Public Sub Clear()

		' The Finally block empties the add-order list and bumps the version even if
		' re-sorting a row throws.
		MyBase.InternalClear()

		Try


			' Iterates the add-order list, because the main list was already cleared above.
			For Each row As UltraGridRow In Me.RowAddOrder
				If row.ParentCollection Is Me.ParentRows Then
					' sort the row into its correct location
					'
					Me.ParentRows.MoveRowToCorrectSortOrder(row)
				End If
			Next

		Finally

			Me.RowAddOrder.Clear()

			Me.BumpFixedRowsCollectionVersion()
		End Try

		Me.NotifyPropChange(PropertyIds.Clear)
	End Sub

#End Region ' Remove

#Region "RefreshSort"

	''' <summary>
	''' Sorts the row. This method works when FixedRowSortOrder is set to Sorted. This
	''' method resorts the otherwise sorted rows. 1. Band.SortedColumns collection
	''' controls the sort order. 2. FixedRowSortOrder must be set to 'Sorted' for the 
	''' rows to be sorted when added to the collection.
	''' </summary>
	Public Sub RefreshSort()
		Dim bandImpl As UltraGridBand = Me.Band

		' With no sorted columns, nothing is done and the recorded sort version is left as it
		' is.
		If bandImpl.HasSortedColumns Then
			' Recorded before sorting, so VerifyFixedRows does not re-sort for the same
			' version. This also happens when there are 0 or 1 rows.
			Me.verifiedSortVersion = bandImpl.SortedColumns.SortVersion

			If Me.Count > 1 Then
				' For fixed rows only
				'
				Dim fixedRows As UltraGridRow() = CType(Me.All, UltraGridRow())
				' Uses the parent collection's row comparer, so fixed rows follow the same
				' order as the other rows.
				Utilities.SortMerge(fixedRows, New RowsCollection.RowsSortComparer(Me.ParentRows))

				' Stick fixed rows back in.
				'
				Dim fixedRowsList As ArrayList = MyBase.List
				' Written straight into the base list, so the add order is left alone and no
				' validation or notification runs.
				fixedRowsList.Clear()
				Dim row As UltraGridRow
				For Each row In fixedRows
					fixedRowsList.Add(row)
				Next

				Me.BumpFixedRowsCollectionVersion()
			End If
		End If
	End Sub

#End Region ' RefreshSort

#Region "IndexOf"

	''' <summary>
	''' Verifies first, so the index matches what Item returns.
	''' </summary>
	Public Overrides Function IndexOf(ByVal obj As Object) As Integer
		Me.VerifyFixedRows()

		Return MyBase.IndexOf(obj)

	End Function

#End Region ' IndexOf

#End Region ' Public Methods and Properties

#Region "Non-Public Methods and Properties"

#Region "Band"

	'''<summary>
	'''Returns the band of the parent rows collection.
	'''</summary>
	Friend ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.ParentRows.Band
		End Get
	End Property

	''' <summary>
	''' returns the associated UltraGridLayout object(read only)
	''' </summary>
	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.Band.Layout
		End Get
	End Property

	''' <summary>
	''' Returns TRUE if the fixed rows are at the top of the row collection.
	''' </summary>
	Friend ReadOnly Property TopFixed() As Boolean
		Get
			' Any style other than Bottom counts as top.
			Return (FixedRowStyle.Bottom <> Me.Band.FixedRowStyleResolved)
		End Get
	End Property

	''' <summary>
	''' Returns TRUE if the fixed rows are at the bottom of the row collection.
	''' </summary>
	Friend ReadOnly Property BottomFixed() As Boolean
		Get
			Return Not Me.TopFixed
		End Get
	End Property

	''' <summary>
	''' Order in which rows were added to the collection.
	''' </summary>
	Private ReadOnly Property RowAddOrder() As ArrayList
		Get
			If Me.rowAddOrderList Is Nothing Then
				Me.rowAddOrderList = New ArrayList(4)
			End If

			Return Me.rowAddOrderList
		End Get
	End Property

#End Region 'Band

#Region "Validation"

	Private Sub ValidateRow(ByVal row As UltraGridRow)
		' this check has to be first!!!
		'
		If Not Me.ParentRows.Contains(row) Then
			Throw New ArgumentException("Row must be from the associated RowsCollection.", "row")
		End If

		If Not row.IsDataRow AndAlso Not row.IsGroupByRow Then
			Throw New ArgumentException("Only data rows and group-by rows can be added to the fixed rows collection.", "row")
		End If
	End Sub

#End Region ' Validation

#Region "Verification"

	''' <summary>
	''' Bumps the fixed rows collection version for the layout.
	''' </summary>
	Friend Sub BumpFixedRowsCollectionVersion()
		' Bumps this collection's version and the layout's grand version, so the next
		' VerifyFixedRows call does not return early.
		Me.fixedRowsCollectionVersion += 1
		Me.Layout.DirtyGridElement(True)

		' Since the RowColCol... collections are marked as dirty, we need to tweek
		' the layout's verification version number.
		'
		Me.Layout.BumpGrandVerifyVersion()
	End Sub

	''' <summary>
	''' Handles any pending changes to the collection. 
	''' </summary>
	''' <remarks>1. Changes can be made directly to the underlying list.</remarks>
	Friend Sub VerifyFixedRows()

		'if the flags indicates that the entire grand verify has been done then
		'we don't need to do anything
		'
		If Me.verifiedGrandVersion = Me.Layout.GrandVerifyVersion Then
			' Nothing has changed layout-wide since the last verification.
			Return
		End If

		' Guards against looping.
		'
		If Me.inVerifyFixedRows Then
			' Remove and RefreshSort below call back into Count, Item and IndexOf, which
			' re-enter this method.
			Return
		End If
		Me.inVerifyFixedRows = True

		Try


			Dim rowsColl As RowsCollection = Me.ParentRows
			Dim bandImpl As UltraGridBand = Me.Band
			Dim bandLayout As UltraGridLayout = bandImpl.Layout
			Dim fixedList As ArrayList = MyBase.List
			' Reading RowAddOrder forces the lazy list to exist, so rowAddOrderList is
			' non-null below.
			Dim addOrder As ArrayList = RowAddOrder

			Dim hasChanges As Boolean = False

			' The sum changes when either the rows collection or its group-by bands change,
			' which triggers a prune.
			If Me.verifiedRowCollectionVersion <> _
				rowsColl.VerifyVersion + rowsColl.verifiedGroupByHierarchyBandsVersion Then

				' update our version number
				'
				Me.verifiedRowCollectionVersion = _
					Me.ParentRows.VerifyVersion + rowsColl.verifiedGroupByHierarchyBandsVersion

				' Prune out rows that no longer belong or are no longer valid.
				'
				Dim i As Integer
				' Walks backwards because Remove deletes the entry from rowAddOrderList.
				For i = rowAddOrderList.Count - 1 To 0 Step -1
					Dim row As UltraGridRow = CType(rowAddOrderList(i), UltraGridRow)

					If Not row.IsStillValid OrElse row.ParentCollection IsNot Me.ParentRows Then
						Me.Remove(row)

						hasChanges = True
					End If
				Next
			End If

			' Make sure it's not over the limit.
			'
			Dim limit As Integer = bandImpl.FixedRowsLimitResolved
			' A limit of 0 or less means no limit. Otherwise the oldest additions go first.
			' For example, with limit 3 and 5 rows, the first two added are removed.
			Do While limit > 0 AndAlso rowAddOrderList.Count > limit
				Me.Remove(CType(rowAddOrderList(0), UltraGridRow))

				hasChanges = True
			Loop

			' Get the sorted columns collection ignoring filtered out columns.
			'
			Dim sc As SortedColumnsCollection = bandImpl.InternalSortedColumns

			' Re-sort the fixed rows if the sort criteria changed.
			'
			If Nothing IsNot sc AndAlso Me.verifiedSortVersion <> sc.SortVersion _
				AndAlso FixedRowSortOrder.Sorted = bandImpl.FixedRowSortOrderResolved Then

				' RefreshSort records the new sort version, so this runs once per sort change.
				Me.RefreshSort()

				hasChanges = True
			End If

			' Changes to this collection or to any fixed rows collection in the layout both
			' trigger repositioning.
			Dim fixedRowsCollectionsVersion As Integer = _
				Me.fixedRowsCollectionVersion _
				+ bandLayout.FixedRowsCollectionsVersion

			If Me.verifiedFixedRowsCollectionVersion <> fixedRowsCollectionsVersion Then

				Me.verifiedFixedRowsCollectionVersion = fixedRowsCollectionsVersion
				hasChanges = True

				' Rows are placed in the parent collection before the break index is computed.
				Me.ParentRows.MoveFixedRowsToProperLocation()

				If Me.TopFixed Then

					' The top case counts up to and including the first row with
					' ScrollCountInternal > 1. For example, counts 1,1,3,1 give a break index
					' of 2, so rows 0 to 2 are fixed resolved. An empty list leaves -1.
					Me.fixedResolvedBreakIndex = -1

					Dim i As Integer
					For i = 0 To fixedList.Count - 1
						Dim row As UltraGridRow = CType(fixedList(i), UltraGridRow)
                           Dim scrollCountInternal As Integer = row.ScrollCountInternal

						Me.fixedResolvedBreakIndex += 1
						If scrollCountInternal > 1 Then
							Exit For
						End If
					Next
				Else

					' The bottom case starts at Count and stops before the first row with
					' ScrollCountInternal > 1. For example, counts 1,3,1,1 give 2, so rows 2
					' and 3 are fixed resolved. An empty list gives 0, which matches no index.
					Me.fixedResolvedBreakIndex = fixedList.Count

					Dim i As Integer
					For i = fixedList.Count - 1 To 0 Step -1
						Dim row As UltraGridRow = CType(fixedList(i), UltraGridRow)
                           Dim scrollCountInternal As Integer = row.ScrollCountInternal

						If scrollCountInternal > 1 Then
							Exit For
						End If

						Me.fixedResolvedBreakIndex -= 1
					Next

				End If

			End If


			If hasChanges Then
				' Since we may have just realized that a hierarchical row has
				' become fixed yet its descendant rows (if any) should appear
				' unfixed, bump the verified special rows cache version
				' we we re-verify the special rows.
				'
				Me.ParentRows.verifiedSpecialRowsCacheVersion -= 1

				Me.Layout.BumpGrandVerifyVersion()
			End If

			' Force VerifyInternal to run at the bottom since we're calling 
			' RefreshSort() function which calls Layout.BumpGrandVerifyVersion
			' even if you haven't makes any changes the Layout.BumpGrandVerifyVersion
			' will cause VerifyInternal to get called again. At the end of VerifyInternals
			' we update the Layout.verifiedGrandVersion with this.VerifyVersion so 
			' check sc.SortVersion != this.verifiedSortVersion will never fail so 
			' VerifyInternal will get called on every OnPaint.
			'
			Me.verifiedGrandVersion = bandLayout.GrandVerifyVersion


		Finally

			inVerifyFixedRows = False

		End Try

	End Sub

	''' <summary>
	''' Verify that the number of fixed rows is within the limit set via the band's FixedRowsLimit.
	''' </summary>
	Private Sub EnsureFixedRowsLimitConstraint()

		Me.VerifyFixedRows()

	End Sub

#End Region ' Verification

#Region "InFixedArea"

	Friend Function IsFixedResolved(ByVal row As UltraGridRow) As Boolean

		' Collections without fixed-row support report no row as fixed resolved.
		If Me.ParentRows.SupportsFixedRows Then

			Me.VerifyFixedRows()

			' is the row selected in this collection
			'
			Dim rowIndex As Integer = Me.IndexOf(row)

			If rowIndex >= 0 Then
				' check if index is within the fixed range
				'
				If Me.TopFixed Then
					' The top case includes indices up to the break. The bottom case includes
					' indices from the break on.
					Return rowIndex <= Me.fixedResolvedBreakIndex
				Else
					Return rowIndex >= Me.fixedResolvedBreakIndex
				End If
			End If

			Return False
		End If

		Return False
	End Function

#End Region 'InFixedArea

#Region "Move"

	''' <summary>
	''' This changes only the base list order, with no verification, version bump or
	''' notification. An unknown row or an out-of-range index is ignored.
	''' </summary>
	Friend Sub Move(ByVal row As UltraGridRow, ByVal newIndex As Integer)

		Dim fixedList As ArrayList = MyBase.List

		Dim oldIndex As Integer = fixedList.IndexOf(row)

		If oldIndex >= 0 AndAlso newIndex >= 0 AndAlso newIndex < fixedList.Count Then
			fixedList.RemoveAt(oldIndex)
			fixedList.Insert(newIndex, row)
		End If

	End Sub

#End Region ' Move

#Region "HasFixedResolvedRows"

	Friend ReadOnly Property HasFixedResolvedRows() As Boolean
		Get
			Dim top As Boolean = Me.TopFixed
			' Walks inward from the fixed end, stopping at the first row that is not fixed
			' resolved. Count and Item verify on every step.
			Dim i As Integer = If(top, 0, Me.Count - 1)
			Dim incr As Integer = If(top, 1, -1)

			While (i >= 0 AndAlso i < Me.Count)
				Dim row As UltraGridRow = Me.Item(i)

				' No more fixed rows? (FixedResolved sorts them in a certain way so check it on this)
				If Not row.FixedResolved Then
					' Since the rows are sorted in a certain way just once a row is encounterred
					' that is not fixed, there can not be any other fixed rows. So return from
					' here.
					Exit While
				End If

				' Check HiddenInternal, not the Hidden because the Hidden when the parent is visible will check
				' the children as well.
				If Not row.HiddenInternal Then
					Return True
				End If

				i += incr
			End While

			Return False
		End Get
	End Property

#End Region ' HasFixedResolvedRows

#End Region ' Non-Public Methods and Properties

End Class

#End Region ' FixedRowsCollection
