Imports Infragistics.Win.CalcEngine

Friend Class SummaryValueReference
	Inherits FormulaTargetRefBase
	Private m_summaryValue As Infragistics.Win.UltraWinGrid.SummaryValue = Nothing

	Friend Sub New(ByVal summaryValue As Infragistics.Win.UltraWinGrid.SummaryValue)

		' summaryValue must not be Nothing; it is dereferenced before the field is set.
		MyBase.New(summaryValue.Layout, summaryValue.Band.CalcReference.GetSummarySettingsReference(summaryValue), summaryValue)
		Me.m_summaryValue = summaryValue
	End Sub

	Friend ReadOnly Property SummaryValue() As Infragistics.Win.UltraWinGrid.SummaryValue
		Get
			Return Me.m_summaryValue
		End Get
	End Property

	Friend Overrides ReadOnly Property ParserInstanceVersion() As Integer
		Get
			Dim rs As RowsCollection = Me.SummaryValue.ParentRows
			' Without parent rows the version is 0.
			Return If(rs Is Nothing, 0, rs.CalcReference.ParserInstanceVersion)
		End Get
	End Property

	Public Overrides ReadOnly Property IsDataReference() As Boolean
		Get
			' return true for this object.  Normally we wouldn't want to return true
			' for this object, but that determination is factored into the CalcEngine 
			' code as its used for determining the recalc priority so just go ahead 
			' and return true for this case to get the case of a summary value reference's
			' data recalc priority incremented to be recalced after the summary settings
			'
			Return True
		End Get
	End Property


	''' <summary>
	''' <see cref="IUltraCalcReference.ElementName"/>
	''' </summary>
	Public Overrides ReadOnly Property ElementName() As String
		Get
			Return Me.SummaryValue.SummarySettings.CalcReference.ElementName
		End Get
	End Property
	Public Overrides ReadOnly Property BaseParent() As Infragistics.Win.CalcEngine.RefBase
		Get
			Return RefUtils.GetRowsReference(Me.SummaryValue.ParentRows)
		End Get
	End Property

	Public Overrides Function FindItem(ByVal name As String) As Infragistics.Win.CalcEngine.IUltraCalcReference
		Return RefUtils.GetNestedColumnReference(Me.SummaryValue.ParentRows, name)
	End Function

	Public Overrides Function FindSummaryItem(ByVal name As String) As Infragistics.Win.CalcEngine.IUltraCalcReference
		Return RefUtils.GetSummaryValueReference(Me.SummaryValue.ParentRows, name)
	End Function

	Public Overrides Function FindItem(ByVal name As String, ByVal index As String) As Infragistics.Win.CalcEngine.IUltraCalcReference
		Dim nestedColumnReference As Infragistics.Win.CalcEngine.IUltraCalcReference = RefUtils.GetNestedColumnReference(Me.SummaryValue.ParentRows, name)

		' A result that is not a nested column reference is returned as is, without applying
		' the index.
		If Not TypeOf nestedColumnReference Is NestedColumnReference Then
			Return nestedColumnReference
		End If

		Return CType(nestedColumnReference, NestedColumnReference).FindItem(name, index)
	End Function

	Public Overrides Function FindItem(ByVal name As String, ByVal index As Integer, ByVal isRelative As Boolean) As Infragistics.Win.CalcEngine.IUltraCalcReference
		Dim nestedColumnReference As Infragistics.Win.CalcEngine.IUltraCalcReference = RefUtils.GetNestedColumnReference(Me.SummaryValue.ParentRows, name)

		If Not TypeOf nestedColumnReference Is NestedColumnReference Then
			Return nestedColumnReference
		End If

		Return CType(nestedColumnReference, NestedColumnReference).FindItem(name, index, isRelative)
	End Function

	Public Overrides Function FindAll(ByVal name As String) As Infragistics.Win.CalcEngine.IUltraCalcReference
		Return Me.FindItem(name)
	End Function

	Public Overrides ReadOnly Property IsDisposedReference() As Boolean
		Get
			Return Me.m_summaryValue Is Nothing OrElse Not Me.m_summaryValue.IsStillValid
		End Get
	End Property

	Public Overrides Property Value() As UltraCalcValue
		Get
			Dim obj As UltraCalcValue

			' Outside a dummy-formula pass, the base value wins only when a formula exists;
			' otherwise the value is read from the summary value itself.
			If Not Me.ContainingFormulaRef.dummyFormula Then
				obj = MyBase.Value

				If obj IsNot Nothing AndAlso MyBase.HasFormula Then
					Return obj
				End If
			End If

			obj = RefUtils.GetCalcValue(Me.SummaryValue.Value, Me)

			Return obj
		End Get

		Set(ByVal value As UltraCalcValue)
			' skip if we are currently calculating a dummy set of formulas on the summary value data type
			If Me.ContainingFormulaRef.dummyFormula Then
				Return
			End If

			' The old value is captured before the base is set so OnSummaryValueChanged
			' receives both old and new values.
			Dim prevValue As Object = Me.SummaryValue.Value

			MyBase.Value = value

			Dim newValue As Object = Me.SummaryValue.Value

			' A disposed reference raises no change notification.
			If Not Me.IsDisposedReference Then
				Me.SummaryValue.OnSummaryValueChanged(prevValue, newValue)
			End If
		End Set
	End Property

	Friend Overrides Sub InvalidateUIElement()
		If Me.SummaryValue IsNot Nothing Then
			Me.SummaryValue.InvalidateItemAllRegions()
		End If
	End Sub

	''' <summary>
	''' <see cref="IUltraCalcReference.ResolveReference"/>
	''' </summary>
	Public Overrides Function ResolveReference( _
		ByVal reference As Infragistics.Win.CalcEngine.IUltraCalcReference, _
		ByVal referenceType As Infragistics.Win.CalcEngine.ResolveReferenceType _
		) As IUltraCalcReference

		' References that are not RefBase are returned unchanged.
		If Not TypeOf reference Is Infragistics.Win.CalcEngine.RefBase Then
			Return reference
		End If

		Dim rowsRef As RowsCollectionReference = RefUtils.GetRowsReference(Me.SummaryValue.ParentRows)

		Dim resolvedRef As Infragistics.Win.CalcEngine.IUltraCalcReference = rowsRef.ResolveReference(reference, referenceType)


		Dim nestedColumnReference As NestedColumnReference = TryCast(resolvedRef, NestedColumnReference)

		If nestedColumnReference IsNot Nothing Then
			' When the resolved column names rows other than its own, a new reference is built
			' over the named rows.
			If nestedColumnReference.rowsParameter IsNot Nothing AndAlso _
				nestedColumnReference.rowsParameter IsNot nestedColumnReference.Rows Then
				Return New NestedColumnReference(nestedColumnReference.rowsParameter, nestedColumnReference.Column, True)
			End If
		End If

		Return resolvedRef
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return Me.m_summaryValue.GetHashCode()
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		' Comparison with an unanchored reference is delegated to it so both sides agree.
		If TypeOf obj Is Infragistics.Win.CalcEngine.RefUnAnchored Then
			Return obj.Equals(Me)
		End If

		Dim cellRef As SummaryValueReference = TryCast(obj, SummaryValueReference)

		' Equal only when both wrap the same SummaryValue instance, matching GetHashCode.
		Return Not (cellRef Is Nothing) AndAlso (Me.m_summaryValue Is cellRef.m_summaryValue)
	End Function
End Class

Friend Class RefCellCollection
	Implements Infragistics.Win.CalcEngine.IUltraCalcReferenceCollection, IEnumerable


	Private Class RefCellCollectionEnumerator
		Implements IEnumerator

		Private collection As RefCellCollection
		Private cell As UltraGridCell = Nothing
		Private rowIterator As RefRowIterator = Nothing

		Friend Sub New(ByVal collection As RefCellCollection)
			Me.collection = collection
			Me.rowIterator = RefRowIterator.CreateRowIterator( _
				collection.column.Layout, _
				collection.scopeRP, _
				collection.referenceBeingEnumerated _
			)
		End Sub

#Region "IEnumerator Interface Implementation"

		Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
			Get
				' Current throws before the first MoveNext, after Reset, or once the
				' enumeration has ended on a missing cell.
				If Me.cell Is Nothing Then
					Throw New System.InvalidOperationException()
				End If

				Return RefUtils.GetCellReference(Me.cell)
			End Get
		End Property

		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			If Not Me.rowIterator.MoveNext() Then
				Return False
			End If

			' The enumeration stops at the first row that has no cell for the column.
			Me.cell = Me.rowIterator.Current.Cells(Me.collection.column)

			Return Not (Nothing Is Me.cell)
		End Function

		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			Me.cell = Nothing
			Me.rowIterator.Reset()
		End Sub

#End Region

	End Class

	Private column As UltraGridColumn = Nothing
	Private scopeRP As Infragistics.Win.CalcEngine.RefParser = Nothing
	Private referenceBeingEnumerated As UltraGridRefBase = Nothing


	' The reference being enumerated may be needed for this collection.
	'
	Public Sub New(ByVal referenceBeingEnumerated As UltraGridRefBase, ByVal column As UltraGridColumn, ByVal scopeRP As Infragistics.Win.CalcEngine.RefParser)
		Me.referenceBeingEnumerated = referenceBeingEnumerated
		Me.column = column
		Me.scopeRP = scopeRP
	End Sub

#Region "IEnumerable Interface Implementation"

	Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return New RefCellCollectionEnumerator(Me)
	End Function


#End Region

End Class

''' <summary>
''' A chain of iterators, one per band or group-by level. Current and CurrentRowsCollection
''' always report the deepest level.
''' </summary>
Friend Class RefRowIterator

	Private band As UltraGridBand = Nothing
	Private tuple As Infragistics.Win.CalcEngine.RefTuple = Nothing
	Private childTuple As Infragistics.Win.CalcEngine.RefTuple = Nothing
	Private child As RefRowIterator = Nothing
	Private rows As RowsCollection = Nothing
	Private row As UltraGridRow = Nothing
	Private recalcDeferredIterator As Boolean = False
	Private usedInRangeRecalc As Boolean = False
	Private rowIndexType As Infragistics.Win.UltraWinGrid.FormulaRowIndexSource = Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.Default
	Private lowestLevelIterator As RefRowIterator = Nothing

	' tells weather MoveNext was executed for the very first time
	'
	Private firstTime As Boolean = True

	' cache the value passed to functions deferred rows collection (e.g.,
	' GetVisibleRowsFromAllScrollRegions) to keep from calling to get a 
	' new collection each time MoveNext is called. We'll only call the 
	' collection once per refRowIterator execution
	'
	Private recalcDeferredRowsList As ArrayList = Nothing

	''' <summary>
	''' Keeps track of the last row index accessed on rowsSortedByListIndex array.
	''' </summary>
	Private rowIndexInRowsSortedByListIndex As Integer = -1

	''' <summary>
	''' Array of unsorted rows (ActualRowsAccessor.UnSorted) sorted by ListIndex. This 
	''' member is only used for iterator having FormulaRowIndexSource set to ListIndex.
	''' </summary>
	Private rowsSortedByListIndex() As UltraGridRow = Nothing

	Private Sub New(ByVal band As UltraGridBand, ByVal tuple As Infragistics.Win.CalcEngine.RefTuple)
		Me.band = band
		Me.tuple = tuple

		Me.rowIndexType = Me.band.FormulaRowIndexSourceResolved
	End Sub


	''' <summary>
	''' Creates a RowIterator for the given reference parser
	''' </summary>
	''' <param name="layout">The associated layout</param>
	''' <param name="rp">Refererence Parser</param>
	''' <param name="referenceBeingEnumerated">Reference being enumerated</param>
	''' <returns>A RowIterator instance</returns>
	Friend Shared Function CreateRowIterator( _
		ByVal layout As UltraGridLayout, _
		ByVal rp As Infragistics.Win.CalcEngine.RefParser, _
		ByVal referenceBeingEnumerated As UltraGridRefBase _
	) As RefRowIterator

		Dim stopBand As UltraGridBand = Nothing

		If TypeOf referenceBeingEnumerated Is SummarySettingsReference Then
			stopBand = CType(referenceBeingEnumerated, SummarySettingsReference).Summary.Band
		ElseIf TypeOf referenceBeingEnumerated Is NestedSummarySettingsReference Then
			stopBand = CType(referenceBeingEnumerated, NestedSummarySettingsReference).Summary.Band
		End If

		' decide if range recalc should be used
		'
		Dim usedInRangeRecalc As Boolean = False
		Dim refColumn As UltraGridColumn
		If TypeOf referenceBeingEnumerated Is ColumnReference OrElse _
			TypeOf referenceBeingEnumerated Is NestedColumnReference Then

			refColumn = referenceBeingEnumerated.ColumnContext

			' see if column is from the formula band which has FormulaRowIndexSource
			' set to ListIndex
			'
			If Not refColumn Is Nothing AndAlso _
				Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.ListIndex = refColumn.Band.FormulaRowIndexSourceResolved Then

				Dim refRowsCollection As RowsCollection = _
					If(TypeOf referenceBeingEnumerated Is ColumnReference, _
					layout.Rows, _
					CType(referenceBeingEnumerated, NestedColumnReference).Rows)

				If Not refRowsCollection Is Nothing Then

					' don't bother to use range recalc for top-level rows
					' that does not require traversal up the hierarchy
					'
					If Not refRowsCollection.Band Is refColumn.Band OrElse _
						refRowsCollection.IsTopLevel = False Then

						usedInRangeRecalc = True
					End If
				End If
			End If
		End If

		' Returns Nothing when the parser yields no tuples, so callers get no iterator at all
		' in that case.
		Dim ta As ArrayList = RefUtils.InsertGroupByColumnTuples(layout, rp, stopBand)

		If ta Is Nothing OrElse ta.Count = 0 Then
			Return Nothing
		End If

		' caluclate the recalcDeferred flag once for better performance
		'
		Dim recalcDeferredIterator As Boolean = referenceBeingEnumerated.RecalcDeferred

		Dim currentBand As UltraGridBand = Nothing
		Dim prevTuple As Infragistics.Win.CalcEngine.RefTuple = Nothing

		Dim firstIterator As RefRowIterator = Nothing
		Dim currentIterator As RefRowIterator = Nothing

		Dim isChildTupleApplied As Boolean = False

		Dim icolumn As UltraGridColumn
		Dim iterator As RefRowIterator

		For Each tuple As Infragistics.Win.CalcEngine.RefTuple In ta
			' check the recalcDeferredIterator flag
			'
			recalcDeferredIterator = recalcDeferredIterator AndAlso _
				(tuple.Scope = Infragistics.Win.CalcEngine.RefTuple.RefScope.None OrElse _
				Infragistics.Win.CalcEngine.RefTuple.RefScope.Row = tuple.Scope)


			iterator = Nothing

			If Not currentBand Is Nothing AndAlso _
				Not tuple.Scope = Infragistics.Win.CalcEngine.RefTuple.RefScope.Grid Then

				icolumn = RefUtils.GetColumn(currentBand, tuple.Name, False)
			Else
				icolumn = Nothing
			End If

			' A new band level begins at the first tuple or at a chaptered column; a band
			' without group-by sort columns gets its iterator immediately.
			If currentBand Is Nothing OrElse _
				(Not icolumn Is Nothing AndAlso icolumn.IsChaptered) Then

				currentBand = RefUtils.GetBand(layout, currentBand, tuple.Name)

				prevTuple = tuple
				isChildTupleApplied = False

				If Not currentBand.HasGroupBySortColumns Then
					iterator = New RefRowIterator(currentBand, tuple)
					isChildTupleApplied = True
				End If

			ElseIf Not isChildTupleApplied Then

				If Not tuple.Scope = Infragistics.Win.CalcEngine.RefTuple.RefScope.Grid AndAlso _
					currentBand.NormalizedCalcReferenceName = tuple.Name Then

					isChildTupleApplied = True
					iterator = New RefRowIterator(currentBand, tuple)


				ElseIf Not icolumn Is Nothing AndAlso icolumn.IsGroupByColumn Then

					iterator = New RefRowIterator(currentBand, tuple)

				Else

					' set flag
					'
					isChildTupleApplied = True

					' Otherwise the band's iterator is built from the band tuple and this
					' tuple becomes its child tuple, which MoveNext checks for Top and Grid
					' scope.
					iterator = New RefRowIterator(currentBand, prevTuple)
					iterator.childTuple = tuple
				End If
			Else
				' isChildTupleApplied is only True after an iterator was created for this
				' band, so currentIterator is set here.
				currentIterator.childTuple = tuple
			End If

			If Not iterator Is Nothing Then

				If firstIterator Is Nothing Then
					firstIterator = iterator
				End If

				If Not currentIterator Is Nothing Then
					currentIterator.child = iterator
					' The parent records the child's tuple as its child tuple, replacing any
					' set earlier.
					currentIterator.childTuple = iterator.tuple
				End If

				currentIterator = iterator
			End If
		Next tuple


		' set the common properties of iterators in one sweeping action 
		' that pass through the iterator chain
		'
		Dim lowestLevelIterator As RefRowIterator = currentIterator

		currentIterator = firstIterator

		Do While Not currentIterator Is Nothing
			currentIterator.lowestLevelIterator = lowestLevelIterator
			currentIterator.usedInRangeRecalc = usedInRangeRecalc
			currentIterator.recalcDeferredIterator = recalcDeferredIterator

			currentIterator = currentIterator.child
		Loop


		' top-most band rows collection is the grid's collection
		'
		firstIterator.rows = layout.Rows

		Return firstIterator
	End Function


	Private ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.band.Layout
		End Get
	End Property


	Public ReadOnly Property Current() As UltraGridRow
		Get
			If Me.child Is Nothing Then
				Return Me.row
			End If

			Return Me.child.Current
		End Get
	End Property

	Public ReadOnly Property CurrentRowsCollection() As RowsCollection
		Get
			If Me.child Is Nothing Then
				Return Me.rows
			End If

			Return Me.child.CurrentRowsCollection
		End Get
	End Property

	Private Function GetFirstRow() As UltraGridRow

		Dim ri As Infragistics.Win.UltraWinGrid.FormulaRowIndexSource = Me.rowIndexType

		If Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.ListIndex = ri Then
			' The ListIndex order is used only at the lowest level of the chain; parent
			' levels, group-by rows and an empty result fall back to RowIndex ordering.
			If Me.child Is Nothing Then

				Me.rowsSortedByListIndex = Nothing
				Me.rowIndexInRowsSortedByListIndex = -1

				' if used in range recalc, filter rows settings must be set so that
				' the collection to have fast access to array of unsoted rows.
				'
				If Me.usedInRangeRecalc Then

					' make recalc engine fast-path in cases where the calc range references
					' a different top-level than the one the currently evaluated cell 
					' belongs to and the calc reference resides in top-level row's hierarchy
					'
					Dim firstRow As UltraGridRow = If(Me.rows.UnSortedActualRows.Count > 0, _
						Me.rows.UnSortedActualRows.GetItem(0, True), Nothing)

					' Fast exit: when the first unsorted row is not under this rows
					' collection, the range belongs to another hierarchy and this level yields
					' no rows.
					If firstRow Is Nothing OrElse Not firstRow.IsDescendantOf(Me.rows) Then
						Return Nothing
					End If

					Me.rowsSortedByListIndex = Me.rows.UnSortedActualRows.ToArray(True)

				ElseIf Not Me.rows.IsGroupByRows Then
					Me.rowsSortedByListIndex = CType(Me.rows.All, UltraGridRow())
					Utilities.SortMerge(rowsSortedByListIndex, New RowsCollection.ListIndexComparer())
				End If

				If Not Me.rowsSortedByListIndex Is Nothing Then
					If Me.rowsSortedByListIndex.Length > 0 Then
						Me.rowIndexInRowsSortedByListIndex = 0
						Return Me.rowsSortedByListIndex(Me.rowIndexInRowsSortedByListIndex)
					Else

						' An empty array is cleared so GetNextRow sees Nothing and ends the
						' level.
						Me.rowsSortedByListIndex = Nothing

						Return Nothing
					End If
				End If
			End If

			ri = Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.RowIndex
		End If

		' This is probably the only area we want to use the collection
		' rather than the band, when using Index. 
		Return RefUtils.GetRow(Me.rows, 0, ri)
	End Function

	Private Function GetNextRow() As UltraGridRow

		Dim ri As Infragistics.Win.UltraWinGrid.FormulaRowIndexSource = Me.rowIndexType

		Dim index As Integer

		If Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.ListIndex = ri Then

			' check the child iterator only if the current iterator
			' does not correspond to data row
			'
			If Me.child Is Nothing AndAlso Not Me.row.IsGroupByRow Then

				Me.rowIndexInRowsSortedByListIndex += 1

				If Me.rowsSortedByListIndex Is Nothing OrElse _
					Me.rowIndexInRowsSortedByListIndex >= Me.rowsSortedByListIndex.Length Then
					Return Nothing
				End If

				Return Me.rowsSortedByListIndex(Me.rowIndexInRowsSortedByListIndex)
			End If

			' use index source since the iterator is chaptered and
			' and current band rows is the flat view
			'
			ri = Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.RowIndex
		End If

		index = RefUtils.GetRowCalcIndex(Me.row, ri)

		' A negative index means the current row could not be located, which ends this level.
		If index < 0 Then
			Return Nothing
		End If


		' We need to be getting these rows out of the row's collection
		' rather than the band, because the bands go cockeyed in adjust
		' mode and when we fix the indexes, the Band's ActualRows collection
		' is not valid, whereas the row's collection gets fixed. But it's also
		' important to get a row out of a flat view, because the UltraGridRowsCollection.RowIndexOf
		' method is not guaranteed to give us the right value when we are
		' in a flate view situation, because the flat view sorts the rows
		' in order to suck them into one giant collection, but then the 
		' RowIndexOf method doesn't know anything about that special
		' collection. 
		'
		Return RefUtils.GetRow(Me.rows, index + 1, ri)
	End Function

	Public Function MoveNext() As Boolean
		' try having inner tuple iterate
		'
		If Not Me.child Is Nothing AndAlso _
			Not Me.firstTime AndAlso _
			Me.child.MoveNext() Then

			Return True
		End If

		' start or continue the iteration loop at our level
		'
		Do
			' The first-call flag is copied and cleared at once, so only the first pass of
			' this loop after a Reset takes the GetFirstRow path and later passes advance.
			Dim firstTimeCopy As Boolean = Me.firstTime

			Me.firstTime = False

			If Me.recalcDeferredIterator Then

				If firstTimeCopy Then
					' The visible rows are fetched again whenever this level restarts,
					' including each time a parent row re-seeds it through InitRowsCollection.
					Me.recalcDeferredRowsList = Me.Layout.GetVisibleRowsFromAllScrollRegions(Me.rows, False, False, True)
				End If

				Do
					Dim index As Integer
					If Me.row IsNot Nothing Then
						index = 1 + Me.recalcDeferredRowsList.IndexOf(Me.row)
					Else
						index = 0
					End If

					If (index >= 0 AndAlso index < Me.recalcDeferredRowsList.Count) Then
						Me.row = CType(Me.recalcDeferredRowsList(index), UltraGridRow)
					Else
						Me.row = Nothing
					End If

					' Only row-scoped tuples filter the visible rows by calc index; any other
					' scope takes every visible row in list order.
					If Me.row Is Nothing OrElse _
						Not Infragistics.Win.CalcEngine.RefTuple.RefScope.Row = Me.tuple.Scope Then
						Exit Do
					End If

					If Me.tuple.ScopeIndex = RefUtils.GetRowCalcIndex(Me.row) Then
						Exit Do
					End If

				Loop
			Else

				Dim rs As Infragistics.Win.CalcEngine.RefTuple.RefScope = Me.tuple.Scope

				'	for the case of a grid rs with either a [] or relative
				'	tuple set we need to make sure that the first 
				'	time we only care about this tuple
				If Not Me.childTuple Is Nothing Then
					' When the child tuple is grid-scoped this level supplies one row only:
					' the first pass proceeds, and any later call ends the iteration.
					If Infragistics.Win.CalcEngine.RefTuple.RefScope.Top = Me.childTuple.Scope Then
						rs = Infragistics.Win.CalcEngine.RefTuple.RefScope.Top
					ElseIf Infragistics.Win.CalcEngine.RefTuple.RefScope.Grid = Me.childTuple.Scope AndAlso _
						Not firstTimeCopy Then
						Me.row = Nothing
						Return False
					End If
				End If

				Select Case rs

					Case Infragistics.Win.CalcEngine.RefTuple.RefScope.None, Infragistics.Win.CalcEngine.RefTuple.RefScope.Top

						'	this case applies to the last level of the chain
						'	of iterators, where we just iterate accross the
						'	children of any given parent row
						If firstTimeCopy Then
							Me.row = Me.GetFirstRow()

							' if the child row does not exist and the iteration is relative because
							' parent is absolute return true to keep iterating
							'
							If Me.row Is Nothing AndAlso _
								Not Me.childTuple Is Nothing AndAlso _
								Infragistics.Win.CalcEngine.RefTuple.RefScope.Grid = Me.childTuple.Scope Then
								Return True
							End If
						Else
							Me.row = Me.GetNextRow()
						End If

					Case Infragistics.Win.CalcEngine.RefTuple.RefScope.Identifier
						'	this is true when you have a specification tuple
						'	in a level not at the bottom of the chain
						If firstTimeCopy Then
							Me.row = Me.GetFirstRow()
						Else
							Me.row = Me.GetNextRow()
						End If

						' if we get a row check that it matches our
						' filter criteria...if it doesn't check the next row
						' if there is one
						Dim nameValuePairs() As Infragistics.Win.CalcEngine.RefParser.NameValuePair = Nothing

						If Not Me.row Is Nothing Then

							' A group-by row is matched by its column's name against the
							' tuple's ScopeID; a data row instead parses ScopeID as name/value
							' pairs, and a parse error throws UltraCalcException.
							If Me.row.IsGroupByRow Then
								nameValuePairs = New RefParser.NameValuePair(0) {}
								nameValuePairs(0) = New Infragistics.Win.CalcEngine.RefParser.NameValuePair(CType(Me.row, UltraGridGroupByRow).Column.FormulaHolder.NormalizedCalcReferenceName, tuple.ScopeID)
							Else
								Dim errString As String = Nothing
								nameValuePairs = Infragistics.Win.CalcEngine.RefParser.ParseNameValuePairs(tuple.ScopeID, errString)

								If Not errString Is Nothing Then
									Throw New Infragistics.Win.CalcEngine.UltraCalcException(errString)
								End If
							End If

							Do While Not Me.row Is Nothing AndAlso Not RefUtils.DoesRowMatchCriteria(Me.row, nameValuePairs)
								Me.row = Me.GetNextRow()
							Loop
						End If


					Case Infragistics.Win.CalcEngine.RefTuple.RefScope.Row


						If firstTimeCopy Then
							' Get the row using the GetRow methods to also ensure
							' that this row is valid. If the row index is bumped
							' below zero or out of range GetRow will return null
							' to us
							'
							Me.row = RefUtils.GetRow(Me.rows, Me.tuple.ScopeIndex)

							If Infragistics.Win.UltraWinGrid.FormulaRowIndexSource.ListIndex = Me.rowIndexType AndAlso _
								Not Me.row Is Nothing AndAlso _
								Not Me.rows Is Me.row.ParentCollection Then

								Me.row = Nothing
							End If
						Else
							Me.row = Nothing
						End If


					Case Else

						Throw New Infragistics.Win.CalcEngine.UltraCalcException(Infragistics.Shared.SR.GetString("LER_Calc_InvalidReference_InvalidScope", Me.tuple.ToString()))

				End Select
			End If

			' check if we get a row from our current level
			'
			If (Not Me.row Is Nothing AndAlso _
				Not Me.child Is Nothing) Then

				' Each parent row restarts the child iterator on that row's own child-band
				' rows; InitRowsCollection also resets the child so its next MoveNext starts
				' from its first row.
				Me.child.InitRowsCollection(Me.row.ChildBands(Me.child.band).Rows)
			End If

		Loop While Not Me.row Is Nothing AndAlso _
				(Not Me.child Is Nothing AndAlso _
				Not Me.child.MoveNext())

		Return Not Me.row Is Nothing
	End Function

	''' <summary>
	''' Only this level is reset; lower levels are reset when a parent row re-seeds them.
	''' </summary>
	Public Sub Reset()
		Me.row = Nothing
		Me.firstTime = True
	End Sub

	Private Sub InitRowsCollection(ByVal rows As RowsCollection)
		Me.rows = rows
		Me.Reset()
	End Sub
End Class


Friend Class RefSummaryValueCollection
	Implements Infragistics.Win.CalcEngine.IUltraCalcReferenceCollection, IEnumerable

	Private Class RefSummaryValueCollectionEnumerator
		Implements IEnumerator

		Private collection As RefSummaryValueCollection
		Private rowIterator As RefRowIterator

		Friend Sub New(ByVal collection As RefSummaryValueCollection)
			Me.collection = collection
			Me.rowIterator = RefRowIterator.CreateRowIterator( _
				Me.collection.summarySettings.Layout, _
				collection.scopeRP, _
				collection.referenceBeingEnumerated _
			)
		End Sub

#Region "IEnumerator Interface Implementation"

		Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
			Get
				' A summary value belongs to a rows collection, so Current uses the deepest
				' level's collection rather than its row.
				Return RefUtils.GetSummaryValueReference( _
					Me.rowIterator.CurrentRowsCollection, _
					Me.collection.summarySettings _
				)
			End Get
		End Property

		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			Return Me.rowIterator.MoveNext()
		End Function

		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			Me.rowIterator.Reset()
		End Sub

#End Region

	End Class


	Private referenceBeingEnumerated As UltraGridRefBase
	Private summarySettings As SummarySettings = Nothing
	Private scopeRP As Infragistics.Win.CalcEngine.RefParser = Nothing


	Public Sub New(ByVal referenceBeingEnumerated As UltraGridRefBase, ByVal summarySettings As SummarySettings, ByVal scopeRP As Infragistics.Win.CalcEngine.RefParser)
		' summarySettings is required because the enumerator reads its Layout.
		If summarySettings Is Nothing Then
			Throw New System.ArgumentNullException("summarySettings")
		End If

		Me.summarySettings = summarySettings
		Me.referenceBeingEnumerated = referenceBeingEnumerated
		Me.scopeRP = scopeRP
	End Sub

#Region "IEnumerable Interface Implementation"

	Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return New RefSummaryValueCollectionEnumerator(Me)
	End Function

#End Region

End Class
