' Holds part of the grid layout's state: images that fall back to cached resource bitmaps,
' load-style and scrolling settings with ShouldSerialize and Reset pairs, and version counters
' that callers bump to invalidate cached verification. It also links the layout to the calculation
' manager: a counter suspends registration, column and summary formulas are re-added or queued for
' recalculation, and a reference tree is built from the root band down. StoreCellValues takes a
' snapshot of one row's cell values, and NotifyCalcEngineOfChangedCellsInStoredRow must follow it
' to compare against that snapshot. A registry maps each multicast appearance to one target or to
' a set of targets, and forwards the appearance's change events to those cells or rows.
#Region " Imports "
Imports System.ComponentModel

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine
Imports System.Windows.Forms
Imports System.Drawing

#End Region

Partial Public Class UltraGridLayout

#Region "Public Properties"

	<LocalizedCategory("LC_Appearance")> _
	<LocalizedDescription("LDR_FixedHeaderOffImage")> _
	Public Property FixedHeaderOffImage() As Image
		Get
			' An explicitly assigned image wins; otherwise the lazily loaded resource bitmap is
			' returned, so the getter never yields Nothing unless the resource itself is missing.
			If Not Nothing Is Me._fixedHeaderOffImage Then
				Return Me._fixedHeaderOffImage
			End If

			Return Me.FixedHeaderOffImageFromResource

		End Get
		Set(ByVal Value As Image)
			' get our default from resource and compare to value to see if user is resetting 
			If Not Value Is Me._fixedHeaderOffImage Then
				' If the value is the same instance as the cached resource bitmap and the owner is
				' an UltraGrid, the field is cleared instead of set. That keeps the property at
				' its default, so ShouldSerializeFixedHeaderOffImage stays False.
				Dim ownerGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)
				If Not ownerGrid Is Nothing AndAlso Me._fixedHeaderOffImageFromResource Is Value Then
					Me._fixedHeaderOffImage = Nothing
				Else
					Me._fixedHeaderOffImage = Value

				End If

				' The grid element is dirtied before the change notification, so listeners that
				' react to the notification see an element that is already marked for re-layout.
				Me.DirtyGridElement( False, True )

				Me.NotifyPropChange( PropertyIds.FixedHeaderOffImage )
			End If
		End Set
	End Property

	Protected Friend Function ShouldSerializeFixedHeaderOffImage() As Boolean
		' Serializes only an explicit image that is not the very resource instance. The check is
		' by reference (Is), not by pixel content.
		Return Not Me._fixedHeaderOffImage Is Nothing AndAlso _
			Not Me._fixedHeaderOffImage Is Me._fixedHeaderOffImageFromResource
	End Function

	Public Sub ResetFixedHeaderOffImage()
		' Passing Nothing stores Nothing, so the getter falls back to the resource image again.
		Me.FixedHeaderOffImage = Nothing
	End Sub


	<LocalizedCategory("LC_Appearance")> _
	<LocalizedDescription("LDR_FixedRowOnImage")> _
	Public Property FixedRowOnImage() As System.Drawing.Image
		Get
			' Falls back to the same resource bitmap as the fixed-header "on" image, so row and
			' header indicators look alike until one of them is assigned.
			If Not Nothing Is Me._fixedRowOnImage Then
				Return Me._fixedRowOnImage
			End If

			Return Me.FixedHeaderOnImageFromResource
		End Get
		Set(ByVal value As System.Drawing.Image)
			' get our default from resource and compare to value to see if user is resetting 
			If Not value Is Me._fixedRowOnImage Then
				Dim ownerGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)
				' Compared by reference with the header "on" resource bitmap, which is the
				' getter's fallback. Assigning that same instance back resets the property rather
				' than storing it.
				If Not ownerGrid Is Nothing AndAlso Me._fixedHeaderOnImageFromResource Is value Then
					Me._fixedRowOnImage = Nothing
				Else
					Me._fixedRowOnImage = value
				End If

				Me.DirtyGridElement( False, True )

				Me.NotifyPropChange( PropertyIds.FixedRowOnImage )
			End If
		End Set
	End Property

	Protected Friend Function ShouldSerializeFixedRowOnImage() As Boolean
		Return Not Me._fixedRowOnImage Is Nothing AndAlso _
			Not Me._fixedRowOnImage Is Me._fixedHeaderOnImageFromResource

	End Function

	Public Sub ResetFixedRowOnImage()
		Me.FixedRowOnImage = Nothing
	End Sub

	<LocalizedCategory("LC_Appearance")> _
	<LocalizedDescription("LDR_FixedRowOffImage")> _
	Public Property FixedRowOffImage() As System.Drawing.Image
		Get
			' Shares the header "off" resource bitmap as its default, exactly as
			' FixedHeaderOffImage does.
			If Not Nothing Is Me._fixedRowOffImage Then
				Return Me._fixedRowOffImage
			End If

			Return Me.FixedHeaderOffImageFromResource
		End Get
		Set(ByVal value As System.Drawing.Image)
			' get our default from resource and compare to value to see if user is resetting 
			If Not value Is Me._fixedRowOffImage Then
				Dim ownerGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)
				' Assigning the shared header "off" resource instance clears the field, so the
				' property returns to its default and is not serialized.
				If Not ownerGrid Is Nothing AndAlso Me._fixedHeaderOffImageFromResource Is value Then
					Me._fixedRowOffImage = Nothing
				Else
					Me._fixedRowOffImage = value
				End If

				Me.DirtyGridElement( False, True )

				Me.NotifyPropChange( PropertyIds.FixedRowOffImage )
			End If
		End Set
	End Property

	Protected Friend Function ShouldSerializeFixedRowOffImage() As Boolean
		Return Not Me._fixedRowOffImage Is Nothing AndAlso _
			Not Me._fixedRowOffImage Is Me._fixedHeaderOffImageFromResource
	End Function

	Public Sub ResetFixedRowOffImage()
		Me.FixedRowOffImage = Nothing
	End Sub

	Public Property ColumnScrollbarSmallChange() As Integer
		Get
			Return Me._columnScrollbarSmallChange
		End Get
		Set(ByVal Value As Integer)
			' The range check only runs when the value actually changes. Setting the current value
			' again never throws, even through this path.
			If Me._columnScrollbarSmallChange <> Value Then
				' Zero and negative steps are rejected. For example, 0 throws
				' ArgumentOutOfRangeException and 1 is accepted.
				If Value <= 0 Then
					Throw New ArgumentOutOfRangeException("ColumnScrollbarSmallChange", Value, SR.GetString("LER_ArguementOutOfRangeException12"))
				End If

				Me._columnScrollbarSmallChange = Value

				' The column scroll regions must recompute their metrics so that the new step size
				' is used on the next horizontal scroll.
				Me.ColScrollRegions.DirtyMetrics()
				Me.NotifyPropChange(PropertyIds.ColumnScrollbarSmallChange)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeColumnScrollbarSmallChange() As Boolean
		' Serialized only when the value differs from the shared HORIZONTAL_SCROLLBAR_SMALL_CHANGE
		' constant that Reset restores.
		Return ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE <> Me._columnScrollbarSmallChange
	End Function

	Public Sub ResetColumnScrollbarSmallChange()
		Me.ColumnScrollbarSmallChange = ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE
	End Sub

	' Wrote utility function to try and exit edit modes on this control.
	'
	Friend Function ExitEditModeHelper() As Boolean
		' Tries to leave edit mode on the active cell and reports whether the grid ended up
		' outside edit mode.
		Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell = Me.ActiveCell
		If Not cell Is Nothing Then
			cell.ExitEditMode()
		End If

		' ActiveCell is read again rather than trusting the exit call, so the result reflects
		' whatever state that attempt left. It returns True when no cell is active or the active
		' cell is no longer editing.
		cell = Me.ActiveCell
		Return cell Is Nothing OrElse Not cell.IsInEditMode

	End Function 'ExitEditModeHelper


	Friend Sub BumpGrandVerifyVersion()
		' Code that cached work against GrandVerifyVersion sees a new number and redoes its
		' verification.
		Me._grandVerifyVersion += 1

		' A grand bump always invalidates the row child elements cache as well, while
		' BumpRowChildElementsCacheVersion can be called alone for the narrower case.
		Me.BumpRowChildElementsCacheVersion()
	End Sub

	Friend ReadOnly Property GrandVerifyVersion() As Integer
		Get
			Return Me._grandVerifyVersion
		End Get
	End Property

	Friend Sub BumpRowChildElementsCacheVersion()
		Me._rowChildElementsCacheVersion += 1
	End Sub

	Friend ReadOnly Property RowChildElementsCacheVersion() As Integer
		Get
			Return Me._rowChildElementsCacheVersion
		End Get
	End Property

	''' <summary>
	''' Passing Nothing for changedBand marks the default editors of every allocated column in every
	''' band as dirty; passing a band limits this to that band's columns.
	''' </summary>
	Friend Sub BumpVerifyEditorVersionNumber( ByVal changedBand As UltraGridBand )
		If Not Nothing Is Me._bands Then
			Dim band As UltraGridBand
			Dim column As UltraGridColumn

			Dim bandEnum As BandEnumerator = Me._bands.GetEnumerator
			While bandEnum.MoveNext
				band = bandEnum.Current
				' Bands whose columns have not been allocated are skipped, so the loop never
				' reaches their Columns collection.
				If Not Nothing Is band AndAlso band.HasColumnsBeenAllocated Then
					Dim columnEnum As ColumnEnumerator = band.Columns.GetEnumerator
					While columnEnum.MoveNext
						column = columnEnum.Current
						If Nothing Is changedBand OrElse changedBand Is band Then
							column.DirtyDefaultEditor()
						End If
					End While
				End If
			End While
		End If
	End Sub

#Region "AppStyling"

	''' <summary>
	''' Returns the property names that a preset of the given type may set on the layout. presetType
	''' is a flag set, so Layout and Behavior can both apply at once.
	''' </summary>
	Private Function ISupportPresets_GetPresetProperties( _
		ByVal presetType As PresetType _
		) As String() Implements ISupportPresets.GetPresetProperties


		Dim list As ArrayList = New ArrayList

		' These four names are included for every preset type, including types with neither flag.
		list.Add("AddNewBox")
		list.Add("GroupByBox")
		list.Add("Override")
		list.Add("ScrollBarLook")

		' Layout properties						
		If (presetType And PresetType.Layout) = PresetType.Layout Then

			' With only the Layout flag, the list grows to 22 names: these 18 plus the four shared
			' ones.
			list.Add("Appearance")
			list.Add("BorderStyle")
			list.Add("BorderStyleCaption")
			list.Add("CaptionAppearance")
			list.Add("CaptionVisible")
			list.Add("FilterDropDownButtonImage")
			list.Add("FilterDropDownButtonImageActive")
			list.Add("FixedHeaderOffImage")
			list.Add("FixedHeaderOnImage")

			list.Add("FixedRowOnImage")
			list.Add("FixedRowOffImage")

			list.Add("InterBandSpacing")
			list.Add("RowConnectorColor")
			list.Add("RowConnectorStyle")
			list.Add("SplitterBarHorizontalAppearance")
			list.Add("SplitterBarVerticalAppearance")
			list.Add("SplitterBarWidth")
			list.Add("SummaryButtonImage")

		End If

		' Behavior properties						
		If (presetType And PresetType.Behavior) = PresetType.Behavior Then
			' With only the Behavior flag, the list has 19 names (15 here plus the shared four).
			' With both flags it has 37.
			list.Add("AutoFitStyle")
			list.Add("MaxColScrollRegions")
			list.Add("MaxRowScrollRegions")
			list.Add("ScrollBounds")
			list.Add("ScrollStyle")
			list.Add("TabNavigation")
			list.Add("UseFixedHeaders")
			list.Add("ColumnScrollbarSmallChange")
			list.Add("MaxBandDepth")
			list.Add("NewBandLoadStyle")
			list.Add("NewColumnLoadStyle")
			list.Add("LoadStyle")
			list.Add("Scrollbars")
			list.Add("ViewStyle")
			list.Add("ViewStyleBand")
		End If

		Return CType(list.ToArray(GetType(String)), String())
	End Function

	Private Function ISupportPresets_GetPresetTargetTypeName() As String Implements ISupportPresets.GetPresetTargetTypeName
		Return "UltraGridLayout"
	End Function


#End Region

	<LocalizedDescription("LDR_UltraGridLayout_P_LoadStyle")> _
	<LocalizedCategory("LC_Behavior")> _
	Public Property LoadStyle() As LoadStyle
		Get
			Return Me._loadStyle
		End Get
		Set(ByVal Value As LoadStyle)
			If Me._loadStyle <> Value Then
				' Only defined LoadStyle members are accepted, and only when the value actually
				' changes.
				If Not [Enum].IsDefined(GetType(LoadStyle), Value) Then
					Throw New System.ComponentModel.InvalidEnumArgumentException("LoadStyle", CInt(Value), GetType(LoadStyle))
				End If

				Me._loadStyle = Value

				Me.NotifyPropChange(PropertyIds.LoadStyle)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeLoadStyle() As Boolean
           ' PreloadRows is the default: it is the value Reset restores, and it is never
           ' serialized.
           Return Not (Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows = Me.LoadStyle)
	End Function

	Public Sub ResetLoadStyle()
           Me.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows
	End Sub

	Friend ReadOnly Property AlwaysSerializeBandsAndColumns() As Boolean
		Get
			' True only when the grid has no data source but the layout already carries band
			' structure, meaning more than one band or a first band with at least one column. For
			' example, one band with zero columns gives False.
			Return Not Me.Grid Is Nothing AndAlso Me.Grid.DataSource Is Nothing AndAlso _
				Not Me._bands Is Nothing AndAlso _
				(Me._bands.Count > 1 OrElse _
				(Me._bands.Count > 0 AndAlso Not Me._bands(0).Columns Is Nothing AndAlso Me._bands(0).Columns.Count > 0))
		End Get
	End Property

	Public Function GetCachedGraphics() As Graphics
		' A print layout measures with the print manager's printer metrics graphics, so text sizes
		' match the printer and not the screen.
		If Me.IsPrintLayout Then
			Dim printGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)
			Debug.Assert(Not printGrid Is Nothing AndAlso Not printGrid.PrintManager Is Nothing)
			Return printGrid.PrintManager.PrinterMetricsGraphics
		Else
			Return Infragistics.Win.DrawUtility.GetCachedGraphics(Me.Grid)
		End If
	End Function

	Public Sub ReleaseCachedGraphics(ByVal gr As Graphics)
		' Only the screen graphics came from DrawUtility's cache, so only those are returned to
		' it. The printer graphics are left to the print manager.
		If Not Me.IsPrintLayout Then
			Infragistics.Win.DrawUtility.ReleaseCachedGraphics(gr)
		End If
	End Sub

#Region "Calculations"

	Friend ReadOnly Property CalcReference() As GridReference
		Get
			' Created on first access. Use HasCalcReference to test for it without creating it.
			If Me._calcReference Is Nothing Then
				Me._calcReference = New GridReference(Me)
			End If

			Return Me._calcReference
		End Get
	End Property

	Friend ReadOnly Property HasCalcReference() As Boolean
		Get
			Return Not Nothing Is Me._calcReference
		End Get
	End Property

	Friend Sub RecreateCalcReference()
		' If notifications are already suspended, they are not suspended again here, so the outer
		' caller's suspend and resume pairing stays in control.
		Dim wasSuspended As Boolean = Me.CalcManagerNotificationsSuspended

		If Not wasSuspended Then
			Me.SuspendCalcManagerNotifications()
		End If

		' The reference is dropped while the grid is unregistered from the calc manager. The next
		' CalcReference access creates a fresh GridReference.
		Me._calcReference = Nothing

		If Not wasSuspended Then
			Me.ResumeCalcManagerNotifications()
		End If
	End Sub

	Friend ReadOnly Property CalcManager() As IUltraCalcManager
		Get
			If Me._grid Is Nothing Then
				Return Nothing
			End If

			Return Me._grid.CalcManager
		End Get
	End Property

	Friend Sub SuspendCalcManagerNotifications()
		Dim wasSuspended As Boolean = Me.CalcManagerNotificationsSuspended

		' A counter, not a flag, so nested suspends each need a matching
		' ResumeCalcManagerNotifications.
		Me.calcManagerNotificationsSuspended_Counter += 1

		' The grid unregisters only on the first suspend; inner nested calls just raise the count.
		If Not wasSuspended AndAlso Not Me.Grid Is Nothing Then
			Me.Grid.UnRegisterFromCalcManager()
		End If
	End Sub

	Friend Sub ResumeCalcManagerNotifications()
		If Me.CalcManagerNotificationsSuspended Then
			Me.calcManagerNotificationsSuspended_Counter -= 1

			' The grid registers again only when the last outstanding suspend is resumed.
			If Not Me.CalcManagerNotificationsSuspended AndAlso Not Me.Grid Is Nothing Then
				Me.Grid.RegisterWithCalcManager()
			End If
		End If
	End Sub

	Friend ReadOnly Property CalcManagerNotificationsSuspended() As Boolean
		Get
			' A layout that is not the display layout always reports suspended, so it never
			' registers or unregisters the grid.
			Return Me.calcManagerNotificationsSuspended_Counter > 0 OrElse Not Me.IsDisplayLayout
		End Get
	End Property

	''' <summary>
	''' Walks every band's columns and summaries and asks each formula holder to re-add its
	''' reference to the calc network, given the calc manager used before.
	''' </summary>
	Friend Sub RehookWithCalcManager(ByVal oldCalcManager As IUltraCalcManager)
		Dim bandsColl As BandsCollection = Me._bands
		If bandsColl Is Nothing Then
			Return
		End If

		Dim band As UltraGridBand
		Dim column As UltraGridColumn

		Dim bandEnum As BandEnumerator = bandsColl.GetEnumerator()
		While bandEnum.MoveNext()
			band = bandEnum.Current
			If Not band Is Nothing Then
				Dim columnEnum As ColumnEnumerator = band.Columns.GetEnumerator()
				While columnEnum.MoveNext()
					column = columnEnum.Current
					If Not column Is Nothing Then
						column.FormulaHolder.ReaddReferenceToCalcNetwork(oldCalcManager)
					End If
				End While

				For Each summary As SummarySettings In band.Summaries
					If Not summary Is Nothing Then
						summary.FormulaHolder.ReaddReferenceToCalcNetwork(oldCalcManager)
					End If
				Next
			End If
		End While
	End Sub

	Private Sub AddRecalcDeferredFormulasToRecalcChain_Helper(ByVal formulaRef As FormulaRefBase)
		' Only references whose recalculation was deferred, that have an active formula, and whose
		' formula parses without a syntax error are queued. All others are left alone.
		If formulaRef.RecalcDeferredBase AndAlso Not Me.CalcManager Is Nothing AndAlso _
			formulaRef.FormulaHolder.HasActiveFormula AndAlso formulaRef.HasFormula AndAlso _
			Not formulaRef.Formula.HasSyntaxError Then
			Me.CalcManager.PerformAction(UltraCalcAction.AddReferenceToRecalcChain, formulaRef)
		End If
	End Sub

	Friend Sub AddRecalcDeferredFormulasToRecalcChain()
		Dim bandsColl As BandsCollection = Me._bands
		' Without bands or a calc manager there is nothing to queue, so the method returns before
		' walking the bands.
		If bandsColl Is Nothing OrElse Me.CalcManager Is Nothing Then
			Return
		End If

		Dim band As UltraGridBand
		Dim column As UltraGridColumn

		Dim bandEnum As BandEnumerator = bandsColl.GetEnumerator()
		While bandEnum.MoveNext()
			band = bandEnum.Current
			If Not band Is Nothing Then
				Dim columnEnum As ColumnEnumerator = band.Columns.GetEnumerator()
				While columnEnum.MoveNext()
					column = columnEnum.Current
					If Not column.CalcReference Is Nothing Then
						Me.AddRecalcDeferredFormulasToRecalcChain_Helper(column.CalcReference)
					End If
				End While

				For Each summary As SummarySettings In band.Summaries
					If Not summary.CalcReference Is Nothing Then
						Me.AddRecalcDeferredFormulasToRecalcChain_Helper(summary.CalcReference)
					End If
				Next
			End If
		End While
	End Sub

	''' <summary>
	''' Builds a designer reference tree for a band. Its children are leaf nodes for non-chaptered
	''' columns and keyed summaries that have calc references, followed by a sub-tree for each keyed
	''' child band.
	''' </summary>
	Friend Shared Function GetReferenceNode(ByVal band As UltraGridBand) As ReferenceNode
		Dim nodes As ArrayList = New ArrayList
		Dim column As UltraGridColumn
		Dim childBand As UltraGridBand
		Dim childNode As ReferenceNode

		Dim columnEnum As ColumnEnumerator = band.Columns.GetEnumerator()
		While columnEnum.MoveNext()
			column = columnEnum.Current
			If Not column.IsChaptered AndAlso Not column.CalcReference Is Nothing Then
				nodes.Add(New ReferenceNode(column.CalcReference, Nothing, True))
			End If
		End While

		For Each summary As SummarySettings In band.Summaries
			If Not summary.Key Is Nothing AndAlso summary.Key.Length > 0 AndAlso Not summary.CalcReference Is Nothing Then
				nodes.Add(New ReferenceNode(summary.CalcReference, Nothing, True))
			End If
		Next

		' Child bands are found by scanning every band in the layout for this band as parent,
		' recursing into each keyed one.
		Dim bandEnum As BandEnumerator = band.Layout.Bands.GetEnumerator()
		While bandEnum.MoveNext()
			childBand = bandEnum.Current
			If childBand.ParentBand Is band AndAlso Not childBand.Key Is Nothing AndAlso childBand.Key.Length > 0 Then
				childNode = GetReferenceNode(childBand)
				If Not childNode Is Nothing Then
					nodes.Add(childNode)
				End If
			End If
		End While

		' A band with nothing to offer returns Nothing, so a child band with no references is
		' dropped from its parent's tree rather than shown empty. For example, a root band with
		' two calc columns and an empty child band yields a root node with two children.
		If nodes.Count <= 0 Then
			Return Nothing
		End If

		Return New ReferenceNode(band.CalcReference, CType(nodes.ToArray(GetType(ReferenceNode)), ReferenceNode()), False)
	End Function

	Friend Function GetDesignerReferences() As ReferenceNode
		If Me.Bands Is Nothing OrElse Me.Bands.Count <= 0 Then
			Return Nothing
		End If

		' The tree is rooted at Bands(0); other bands are reached through their parent chain.
		Return GetReferenceNode(Me.Bands(0))
	End Function

#End Region

	''' <summary>
	''' Recursively walks the UI element tree below elem. Descent stops at each
	''' RowCellAreaUIElement, whose row is added once; the map acts as a set, with DBNull.Value as a
	''' marker.
	''' </summary>
	Private Sub GetCardAreaRowsHelper(ByVal elem As UIElement, ByVal list As ArrayList, ByVal map As Hashtable)
		Dim childElements As UIElementsCollection = If(Not elem Is Nothing AndAlso elem.HasChildElements, elem.ChildElements, Nothing)

		If Not childElements Is Nothing Then
			For i As Integer = 0 To childElements.Count - 1
				Dim childElem As UIElement = childElements(i)
				Dim rowCellArea As RowCellAreaUIElement = TryCast(childElem, RowCellAreaUIElement)

				If rowCellArea Is Nothing Then
					Me.GetCardAreaRowsHelper(childElem, list, map)
				Else
					Dim row As UltraGridRow = rowCellArea.Row
					If Not row Is Nothing AndAlso Not map.ContainsKey(row) Then
						list.Add(row)
						map(row) = DBNull.Value
					End If
				End If
			Next
		End If
	End Sub

	Private Sub GetCardAreaRows(ByVal cardRow As UltraGridRow, ByVal list As ArrayList, ByVal map As Hashtable)
		Dim elem As UIElement = Me.UIElement

		If Not elem Is Nothing Then
			' The card area is looked up by the card row's parent collection, so every row shown
			' in that card area is collected and not just the visible row passed in.
			elem = elem.GetDescendant(GetType(CardAreaUIElement), cardRow.ParentCollection)
		End If

		If Not elem Is Nothing Then
			Me.GetCardAreaRowsHelper(elem, list, map)
		End If
	End Sub

	Friend Function GetVisibleRowsFromAllScrollRegions(ByVal ownerRows As RowsCollection, ByVal excludeRowAncestors As Boolean, ByVal excludeGroupByRows As Boolean, ByVal forCalculations As Boolean) As ArrayList
		Dim list As ArrayList = New ArrayList
		Dim map As Hashtable = New Hashtable
		Dim rsr As RowScrollRegion
		Dim visRow As VisibleRow
		Dim row As UltraGridRow
		Dim i, count As Integer
		Dim listRow As UltraGridRow

		' Each row shown in any row scroll region is added, along with its ancestors unless
		' excludeRowAncestors is set. The shared map stops the climb at the first row already
		' seen, so regions that overlap add each row once.
		If Not Me.RowScrollRegions Is Nothing Then
			Dim rsrEnum As RowScrollRegionsCollection.RowScrollRegionEnumerator = Me.RowScrollRegions.GetEnumerator()
			While rsrEnum.MoveNext()
				rsr = rsrEnum.Current
				If Not rsr Is Nothing AndAlso Not rsr.VisibleRows Is Nothing Then
					Dim visRowEnum As VisibleRowsCollection.VisibleRowEnumerator = rsr.VisibleRows.GetEnumerator()
					While visRowEnum.MoveNext()
						visRow = visRowEnum.Current
						row = visRow.Row

						Dim parentRow As UltraGridRow
						Do
							If row Is Nothing OrElse map.ContainsKey(row) Then
								Exit Do
							End If

							' A card row stands for its whole card area, so every row in that area
							' is gathered in its place.
							If Not row.IsCard Then
								list.Add(row)
							Else
								Me.GetCardAreaRows(row, list, map)
							End If

							map(row) = DBNull.Value

							' With excludeRowAncestors only the visible row itself is kept. For
							' example, with visible row R under parent P, the result is R, or R
							' and P without the flag.
							If excludeRowAncestors OrElse row Is Nothing Then
								Exit Do
							End If

							parentRow = row.ParentRow
							row = parentRow
						Loop While Not parentRow Is Nothing
					End While
				End If
			End While
		End If

		map.Clear()

		count = list.Count
		For i = 0 To count - 1
			listRow = CType(list(i), UltraGridRow)
			' A row is dropped when it belongs to a different collection than ownerRows, is a
			' group-by row that the caller excludes, is neither a data row nor a group-by row when
			' collecting for calculations, or is no longer valid.
			If (Not ownerRows Is Nothing AndAlso Not ownerRows Is listRow.ParentCollection) OrElse _
				(excludeGroupByRows AndAlso listRow.IsGroupByRow) OrElse _
				(forCalculations AndAlso Not listRow.IsDataRow AndAlso Not listRow.IsGroupByRow) OrElse _
				Not listRow.IsStillValid Then
				' Filtered entries are set to Nothing and removed in one pass afterwards, so
				' indexes do not shift while the loop is still running.
				list(i) = Nothing
			End If
		Next

		GridUtils.RemoveAll(list, Nothing)
		' The survivors are ordered by RowComparerByRelation, so the result follows that
		' comparer's order rather than the order of the scroll regions.
		Utilities.SortMerge(list, New UltraGridLayout.RowComparerByRelation())

		Return list
	End Function

	''' <summary>
	''' Records the current value of each non-chaptered column of the row so that
	''' NotifyCalcEngineOfChangedCellsInStoredRow can later tell which cells changed.
	''' </summary>
	Friend Sub StoreCellValues(ByVal row As UltraGridRow)
		' Any earlier snapshot is discarded first, so only one row is tracked at a time.
		Me.ClearStoredCellValues()

		If Not row Is Nothing AndAlso Not row.Band Is Nothing AndAlso row.IsStillValid Then
			Dim columns As ColumnsCollection = row.Band.Columns
			Me.storedCellValues = New Hashtable(1 + columns.Count)

			Dim column As UltraGridColumn
			Dim cellValue As Object

			Dim columnEnum As ColumnEnumerator = columns.GetEnumerator()
			While columnEnum.MoveNext()
				column = columnEnum.Current
				If Not column.IsChaptered Then
					cellValue = row.GetCellValue(column)
					' Nothing values are not stored. Such columns will be reported as changed
					' later, whatever their new value is.
					If Not cellValue Is Nothing Then
						Me.storedCellValues(column) = cellValue
					End If
				End If
			End While

			' The row is remembered only when a snapshot was actually taken; an invalid or
			' band-less row leaves no stored row behind.
			Me._storedCellValuesRow = row
		End If
	End Sub

	Friend ReadOnly Property StoredCellValuesRow() As UltraGridRow
		Get
			Return Me._storedCellValuesRow
		End Get
	End Property

	Friend Sub ClearStoredCellValues()
		Me._storedCellValuesRow = Nothing

		If Not Me.storedCellValues Is Nothing Then
			Me.storedCellValues.Clear()
		End If

		Me.storedCellValues = Nothing
	End Sub

	Friend Sub NotifyCalcEngineOfChangedCellsInStoredRow()
		If Not Me._storedCellValuesRow Is Nothing AndAlso Not Me.storedCellValues Is Nothing AndAlso Me._storedCellValuesRow.IsStillValid Then
			Dim column As UltraGridColumn
			Dim storedValue As Object

			Dim columnEnum As ColumnEnumerator = Me._storedCellValuesRow.Band.Columns.GetEnumerator()
			While columnEnum.MoveNext()
				column = columnEnum.Current
				If Not column.IsChaptered Then
					storedValue = Me.storedCellValues(column)
					' A column is reported when no value was stored for it or when its current
					' value differs by Object.Equals. For example, a stored 5 that now reads 5 is
					' skipped, while 5 becoming 6 is reported.
					If storedValue Is Nothing OrElse Not Object.Equals(storedValue, Me._storedCellValuesRow.GetCellValue(column)) Then
						Me._storedCellValuesRow.ParentCollection.NotifyCalcManager_ValueChanged(Me._storedCellValuesRow, column)
					End If
				End If
			End While
		End If

		' The snapshot is always cleared, even when nothing was compared, so each StoreCellValues
		' call is consumed once.
		Me.ClearStoredCellValues()
	End Sub

	Friend ReadOnly Property FormulaRowIndexSourceDefault() As FormulaRowIndexSource
		Get
			' A FormulaRowIndexSource set explicitly on the layout's override wins; otherwise
			' VisibleIndex is the default.
			If Not Me.overrideObj Is Nothing AndAlso Me.overrideObj.ShouldSerializeFormulaRowIndexSource() Then
				Return Me.overrideObj.FormulaRowIndexSource
			End If

			Return FormulaRowIndexSource.VisibleIndex
		End Get
	End Property

	''' <summary>
	''' Forces a full recalculation that includes formulas whose recalculation was deferred.
	''' </summary>
	Friend Sub EnsureAllFormulasCalculated()
		Dim calcMgr As IUltraCalcManager = Me.CalcManager

		If Not calcMgr Is Nothing Then
			Dim gridRef As GridReference = Me.CalcReference
			Try
				' Deferral is switched off on the grid reference while the deferred formulas are
				' queued and recalculated, and the Finally block restores it even if the recalc
				' throws.
				gridRef.recalcDeferredSuspended = True
				Me.AddRecalcDeferredFormulasToRecalcChain()
				calcMgr.PerformAction(UltraCalcAction.Recalc, -1L)
			Finally
				gridRef.recalcDeferredSuspended = False
			End Try
		End If
	End Sub

	Private Sub DelegateSubObjPropChangeTo(ByVal target As Object, ByVal propChange As PropChangeInfo)
		' Cells are tried before rows; a target of any other type is silently ignored.
		Dim cell As UltraGridCell = TryCast(target, UltraGridCell)
		If Not cell Is Nothing Then
			cell.InternalOnSubObjectPropChanged(propChange)
			Return
		End If

		Dim row As UltraGridRow = TryCast(target, UltraGridRow)
		If Not row Is Nothing Then
			row.InternalOnSubObjectPropChanged(propChange)
			Return
		End If
	End Sub

	Private Sub OnMulticastAppearanceChanged(ByVal propChange As PropChangeInfo)
		Dim sourceAppearance As AppearanceBase = TryCast(propChange.Source, AppearanceBase)

		If Not sourceAppearance Is Nothing AndAlso Not Me.multiCastAppearances Is Nothing Then
			' An entry is either a single target object or a Hashtable whose keys are the targets,
			' depending on how many objects share this appearance.
			Dim entry As Object = Me.multiCastAppearances(sourceAppearance)

			If TypeOf entry Is Hashtable Then
				For Each target As Object In CType(entry, Hashtable).Keys
					Me.DelegateSubObjPropChangeTo(target, propChange)
				Next
			Else
				Me.DelegateSubObjPropChangeTo(entry, propChange)
			End If
		End If
	End Sub

	''' <summary>
	''' Registers obj as a target of the appearance's change notifications. The handler delegate is
	''' created once and then reused for every appearance.
	''' </summary>
	Friend Sub SetMulticastAppearance(ByVal multicastAppearance As AppearanceBase, ByVal obj As Object)
		If Me.multiCastAppearances Is Nothing Then
			Me.multiCastAppearances = New Hashtable(2, 0.95F)

			If Me.multicastAppearancePropChangeHandler Is Nothing Then
				Me.multicastAppearancePropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnMulticastAppearanceChanged)
			End If
		End If

		Dim existing As Object = Me.multiCastAppearances(multicastAppearance)

		' With two or more targets already, obj is simply added to the set. Adding the same object
		' twice makes Hashtable.Add throw ArgumentException.
		If TypeOf existing Is Hashtable Then
			CType(existing, Hashtable).Add(obj, DBNull.Value)
			Return
		End If

		' A second target promotes the single stored object to a set that holds both targets.
		If Not existing Is Nothing Then
			Dim targets As Hashtable = New Hashtable(2, 0.95F)
			Me.multiCastAppearances(multicastAppearance) = targets
			targets.Add(existing, DBNull.Value)
			targets.Add(obj, DBNull.Value)
			Return
		End If

		' First target for this appearance: it is stored directly, and only now is the change
		' handler hooked, so each appearance has one subscription.
		Me.multiCastAppearances(multicastAppearance) = obj
		AddHandler multicastAppearance.SubObjectPropChanged, Me.multicastAppearancePropChangeHandler
	End Sub

	Friend Sub RemoveMulticastAppearance(ByVal multicastAppearance As AppearanceBase, ByVal obj As Object)
		If Not Me.multiCastAppearances Is Nothing Then
			Dim existing As Object = Me.multiCastAppearances(multicastAppearance)

			' Removing from a set that leaves exactly one target demotes the entry back to that
			' single object, mirroring the promotion in SetMulticastAppearance. The handler stays
			' hooked.
			If TypeOf existing Is Hashtable Then
				Dim targets As Hashtable = CType(existing, Hashtable)
				targets.Remove(obj)

				If 1 = targets.Count Then
					Dim targetEnum As IEnumerator = targets.GetEnumerator()
					targetEnum.MoveNext()
					Me.multiCastAppearances(multicastAppearance) = CType(targetEnum.Current, DictionaryEntry).Key
					targets.Clear()
					targets = Nothing
					Return
				End If
			ElseIf existing Is obj Then
				Me.multiCastAppearances.Remove(multicastAppearance)
				RemoveHandler multicastAppearance.SubObjectPropChanged, Me.multicastAppearancePropChangeHandler

				If Me.multiCastAppearances.Count = 0 Then
					Me.multiCastAppearances.Clear()
					Me.multiCastAppearances = Nothing
				End If
			End If
		End If
	End Sub

	Private Sub SynchGridBackColor()
		' Only the display layout pushes its default appearance's BackColor to the grid control,
		' so print and export layouts never recolor the grid on screen.
		If Me.IsDisplayLayout AndAlso Not Me._grid Is Nothing Then
			CType(Me._grid, Control).BackColor = Me.GetAppearance(UltraGridLayout.LayoutAppearanceIndex.Default).BackColor
		End If
	End Sub

	<Category("Display"), _
	Description("Determines if the grid's caption area will be displayed.")> _
	Public Property CaptionVisible() As DefaultableBoolean
		Get
			Return Me._captionVisible
		End Get
		Set(ByVal value As DefaultableBoolean)
			' Validation happens only on an actual change; setting the current value again never
			' reaches ValidateEnum.
			If value <> Me._captionVisible Then
				GridUtils.ValidateEnum("CaptionVisible", GetType(DefaultableBoolean), value)

				Me._captionVisible = value

				Me.NotifyPropChange(PropertyIds.CaptionVisible)
			End If
		End Set
	End Property

	Protected Function ShouldSerializeCaptionVisible() As Boolean
		Return Not (Me.CaptionVisible = DefaultableBoolean.Default)
	End Function

	Public Sub ResetCaptionVisible()
		Me.CaptionVisible = DefaultableBoolean.Default
	End Sub

	Friend ReadOnly Property InApplyLoadedBands() As Boolean
		Get
			Return Me._inApplyLoadedBands
		End Get
	End Property

#End Region

#Region "Image from Resource Properties"

	Private ReadOnly Property FixedHeaderOnImageFromResource() As Image
		Get
			' The bitmap is loaded once and cached. Because the same instance is returned every
			' time, the setters' reference comparisons can recognize it.
			If Me._fixedHeaderOnImageFromResource Is Nothing Then
				Me._fixedHeaderOnImageFromResource = _
					Me.GetImageFromResourse("FixedHeaderOn.bmp")
			End If

			Return Me._fixedHeaderOnImageFromResource
		End Get
	End Property


#End Region

	Friend ReadOnly Property FixedCellSeparatorColorDefault() As System.Drawing.Color
		Get
			' The override's separator color applies only when it was explicitly set there;
			' otherwise Gray is used.
			If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeFixedCellSeparatorColor Then
				Return Me.overrideObj.FixedCellSeparatorColor
			Else
				Return System.Drawing.Color.Gray
			End If
		End Get
	End Property




	Friend Sub BumpFixedHeadersVerifyVersion()

		If Not Me._bands Is Nothing Then
			' loop through the bands asking them
			' to verify their fixed headers are correct
			For i As Integer = 0 To Me._bands.Count - 1
				' Each band is asked to re-verify its fixed headers; the layout keeps no
				' fixed-header counter of its own.
				Me._bands(i).BumpFixedHeadersVerifyVersion(True)
			Next
		End If

	End Sub

	Friend Sub BumpFixedRowsCollectionsVersion()
		Me._fixedRowsCollectionsVersion += 1

		' Need to do this - this usually results in the Row or
		' UltraGridBase needing to redo some verification. 
		'
		Me.BumpGrandVerifyVersion()
	End Sub

	Friend ReadOnly Property FixedRowsCollectionsVersion() As Integer
		Get
			Return Me._fixedRowsCollectionsVersion
		End Get
	End Property

	Friend ReadOnly Property DataErrorImageFromResource() As Image
		Get
			' Built once and cached. If the resource is missing or has zero size, whatever was
			' loaded is cached as it is, and a Nothing result means the load is tried again on the
			' next call.
			If Me._dataErrorImageFromResource Is Nothing Then
				Dim originalImage As Bitmap = CType(Me.GetImageFromResourse("DataErrorImage.bmp"), Bitmap)

				' we need to make the top-left corner pixel transparent
				If Not originalImage Is Nothing AndAlso _
					originalImage.Width > 0 AndAlso _
					originalImage.Height > 0 Then

					Dim width As Integer = originalImage.Width
					Dim height As Integer = originalImage.Height

					' A 32bpp ARGB copy is made because the loaded bitmap may have a format
					' without an alpha channel.
					Dim newBitmap As Bitmap = _
						New Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

					Dim bgColor As Color = originalImage.GetPixel(0, 0)

					Dim x As Integer, y As Integer, pixel As Color
					For x = 0 To width - 1
						For y = 0 To height - 1

							pixel = originalImage.GetPixel(x, y)

							' Every pixel equal to the top-left pixel's color becomes fully
							' transparent (alpha 0), not just the corner. All other pixels are
							' copied unchanged.
							If pixel = bgColor Then
								newBitmap.SetPixel(x, y, Color.FromArgb(0, pixel))
							Else
								newBitmap.SetPixel(x, y, pixel)
							End If

						Next
					Next

					Me._dataErrorImageFromResource = newBitmap
					' The source bitmap is disposed once copied, since only the transparent copy
					' is kept.
					originalImage.Dispose()
				Else
					Me._dataErrorImageFromResource = originalImage
				End If
			End If

			Return Me._dataErrorImageFromResource

		End Get
	End Property

	' We need to bump this version number whenever we modify something
	' which affects the base element's NonAnchoredChildrenSizes
	'
	Friend ReadOnly Property ColumnHeaderHeightVersionNumber() As Integer
		Get
			Return Me._columnHeaderHeightVersionNumber
		End Get
	End Property

	Friend Sub BumpColumnHeaderHeightVersionNumber()
		Me._columnHeaderHeightVersionNumber += 1
	End Sub

	<LocalizedCategory("LC_Behavior"), _
	LocalizedDescription("LDR_UltraGridLayout_P_NewColumnLoadStyle")> _
   Public Property NewColumnLoadStyle() As NewColumnLoadStyle
		Get
			Return Me._newColumnLoadStyle
		End Get
		Set(ByVal value As NewColumnLoadStyle)

			If value <> Me._newColumnLoadStyle Then
				' Undefined values are rejected only when the value changes.
				GridUtils.ValidateEnum(GetType(NewColumnLoadStyle), value)

				Me._newColumnLoadStyle = value

				Me.NotifyPropChange(PropertyIds.NewColumnLoadStyle)
			End If

		End Set
	End Property

	Protected Function ShouldSerializeNewColumnLoadStyle() As Boolean
           ' Show is the default that Reset restores and that is not serialized.
           Return Not (Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Show = Me._newColumnLoadStyle)
	End Function

	Public Sub ResetNewColumnLoadStyle()
           Me.NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Show
	End Sub

	<LocalizedCategory("LC_Behavior"), _
	LocalizedDescription("LDR_UltraGridLayout_P_NewBandLoadStyle")> _
	Public Property NewBandLoadStyle() As NewBandLoadStyle
		Get
			Return Me._newBandLoadStyle
		End Get
		Set(ByVal value As NewBandLoadStyle)

			If value <> Me._newBandLoadStyle Then
				' Checked against the defined NewBandLoadStyle members before it is stored.
				GridUtils.ValidateEnum(GetType(NewBandLoadStyle), value)

				Me._newBandLoadStyle = value

				Me.NotifyPropChange(PropertyIds.NewBandLoadStyle)
			End If

		End Set
	End Property

	Protected Function ShouldSerializeNewBandLoadStyle() As Boolean
           Return Not (Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Show = Me._newBandLoadStyle)
	End Function

	Public Sub ResetNewBandLoadStyle()
           Me.NewBandLoadStyle = Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Show
	End Sub

	Friend ReadOnly Property NewColumnLoadStyleInEffect() As NewColumnLoadStyle
		Get
			' A temporary override, when it holds a value, takes precedence over the public
			' NewColumnLoadStyle setting.
			If Not Me.newColumnLoadStyleOverride Is Nothing Then
				Return CType(Me.newColumnLoadStyleOverride, NewColumnLoadStyle)
			Else
				Return Me.NewColumnLoadStyle
			End If
		End Get
	End Property

	Friend ReadOnly Property NewBandLoadStyleInEffect() As NewBandLoadStyle
		Get
			' The same precedence applies to bands: the override field first, then the public
			' NewBandLoadStyle.
			If Not Me.newBandLoadStyleOverride Is Nothing Then
				Return CType(Me.newBandLoadStyleOverride, NewBandLoadStyle)
			Else
				Return Me.NewBandLoadStyle
			End If
		End Get
	End Property

End Class
