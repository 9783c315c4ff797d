#Region "Imports"

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports Infragistics.Win.UltraWinGrid.Serialization
Imports Infragistics.Win.UltraWinGrid.Remoting
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters
Imports System.Reflection
Imports System.ComponentModel
#End Region

Partial Public Class UltraGridLayout

#Region "Save, Load & Clone"

#Region "LoadHelper"
	Private Sub LoadHelper( _
	    ByVal stream As Stream, _
	    ByVal propertyCategories As PropertyCategories, _
	    ByVal formatter As IFormatter)

		' add the binding override for the type resolving
		formatter.Binder = New Infragistics.Win.UltraWinGrid.Serialization.Binder()

		AddHandler System.AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnAppDomainAssemblyResolve

		Dim newLayout As UltraGridLayout = Nothing

		Try
			newLayout = TryCast(formatter.Deserialize(stream), UltraGridLayout)
		Finally
			RemoveHandler System.AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnAppDomainAssemblyResolve
		End Try

		If newLayout Is Nothing Then
			Throw New System.ArgumentException("The stream does not contain a grid layout.", "stream")
		End If

		newLayout.OnDeserializationComplete(False)

		Me.Load(newLayout, propertyCategories)
	End Sub
#End Region

#Region "OnAppDomainAssemblyResolve"
	Private Function OnAppDomainAssemblyResolve(ByVal sender As Object, ByVal e As System.ResolveEventArgs) As System.Reflection.Assembly
		If (e.Name IsNot Nothing) AndAlso (e.Name.StartsWith("Infragistics.Win.UltraWinGrid")) Then
			Return GetType(UltraGridLayout).Assembly
		End If

		Return Nothing
	End Function

#End Region

#Region "InitAppearanceHolders"

	Friend Sub InitAppearanceHolders()
		If Me._valuelists IsNot Nothing Then
			Me._valuelists.InitAppearanceHolders()
		End If

		Me.Bands.InitAppearanceHolders()
	End Sub

#End Region

#Region "Load"

	Public Sub Load(ByVal newLayout As UltraGridLayout, ByVal propertyCategories As PropertyCategories)
		Me.CopyFrom(newLayout, propertyCategories)
	End Sub

#End Region

#Region "Save"

	Public Sub Save(ByVal stream As Stream)
		Me.Save(stream, PropertyCategories.All)
	End Sub

	Public Sub Save(ByVal filename As String)
		Dim fileStream As New FileStream(filename, FileMode.Create, FileAccess.Write)

		Try
			Me.Save(fileStream)
		Finally
			fileStream.Close()
		End Try
	End Sub

	Public Sub Save(ByVal stream As Stream, ByVal propertyCategories As PropertyCategories)
		If Not stream.CanWrite Then
			Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_181"), SR.GetString("LE_ArgumentException_183"))
		End If

		Dim formatter As New BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.File, propertyCategories))
		formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
		formatter.Serialize(stream, Me)
	End Sub

	Public Sub Save(ByVal filename As String, ByVal propertyCategories As PropertyCategories)
		Dim fileStream As New FileStream(filename, FileMode.Create, FileAccess.Write)

		Try
			Me.Save(fileStream, propertyCategories)
		Finally
			fileStream.Close()
		End Try
	End Sub

#End Region

#Region "SaveAsXml"

	Public Sub SaveAsXml(ByVal stream As Stream)
		Me.SaveAsXml(stream, PropertyCategories.All)
	End Sub

	Public Sub SaveAsXml(ByVal filename As String)
		Dim fileStream As New FileStream(filename, FileMode.Create, FileAccess.Write)

		Try
			Me.SaveAsXml(fileStream, PropertyCategories.All)
		Finally
			fileStream.Close()
		End Try
	End Sub

	Public Sub SaveAsXml(ByVal stream As Stream, ByVal propertyCategories As PropertyCategories)
		If Not stream.CanWrite Then
			Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_181"), SR.GetString("LE_ArgumentException_183"))
		End If

		Dim formatter As New SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.File, propertyCategories))
		formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
		formatter.Serialize(stream, Me)
	End Sub

	Public Sub SaveAsXml(ByVal filename As String, ByVal propertyCategories As PropertyCategories)
		Dim fileStream As New FileStream(filename, FileMode.Create, FileAccess.Write)

		Try
			Me.SaveAsXml(fileStream, propertyCategories)
		Finally
			fileStream.Close()
		End Try
	End Sub

#End Region

#Region "ICloneable.Clone"

	Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone

		' make a memberwise clone
		Dim layout As UltraGridLayout = DirectCast(Me.MemberwiseClone(), UltraGridLayout)

		' now copy the other properties into the new object
		layout.InitializeFrom(Me, PropertyCategories.All)

		' return the clone
		Return layout

	End Function

#End Region            'ICloneable.Clone

#Region "InitializeFrom"

	Friend Sub InitializeFrom(ByVal source As UltraGridLayout, ByVal propertyCategories As PropertyCategories)

		Me.InterBandSpacing = source._interBandSpacing
		Me.MaxColScrollRegions = source._maxColScrollRegions
		Me.MaxRowScrollRegions = source._maxRowScrollRegions
		Me.BorderStyle = source._borderStyle
		Me.RowConnectorStyle = source._rowConnectorStyle
		Me.RowConnectorColor = source._rowConnectorColor
		Me.Scrollbars = source._scrollbars
		Me.TabNavigation = source._tabNavigation
		Me.ViewStyle = source._viewStyle
		Me.ViewStyleBand = source._viewStyleBand

		' AutoFitStyle property
		'
		_autoFitStyle = source._autoFitStyle

		' MaxBandDepth property
		'
		_maxBandDepth = source._maxBandDepth

		' PriorityScrolling property
		'
		_priorityScrolling = source._priorityScrolling

		_scrollStyle = source._scrollStyle

		' BorderStyleCaption
		'
		If (256 And CInt(propertyCategories)) <> 0 Then

			_borderStyleCaption = source._borderStyleCaption
		End If

		' SigmaImage
		'
		sigmaImage = source.sigmaImage

		' FilterDropDownButton images
		'
		_filterDropDownButtonImage = source._filterDropDownButtonImage

		_filterDropDownButtonImageActive = source._filterDropDownButtonImageActive

		' UseFixedHeaders
		'
		_useFixedHeaders = source._useFixedHeaders

		' FixedHeaderOnImage
		'
		_fixedHeaderOnImage = source._fixedHeaderOnImage

		' FixedHeaderOffImage
		'
		_fixedHeaderOffImage = source._fixedHeaderOffImage

		' FixedRowOnImage
		'
		_fixedRowOnImage = source._fixedRowOnImage

		' FixedRowOffImage
		'
		_fixedRowOffImage = source._fixedRowOffImage

		' CaptionVisible
		'
		_captionVisible = source._captionVisible

		' NewColumnLoadStyle
		'
		_newColumnLoadStyle = source._newColumnLoadStyle

		' NewBandLoadStyle
		'
		_newBandLoadStyle = source._newBandLoadStyle

		' ColumnScrollBarSmallChange
		'
		_columnScrollbarSmallChange = source._columnScrollbarSmallChange


		' ScrollBounds
		'
		_scrollBounds = source._scrollBounds

		' LoadStyle
		'
		_loadStyle = source._loadStyle

		' Only copy the appearances if the 
		' PropertyCategories.AppearanceCollection bit is set.
		'
		If (propertyCategories And PropertyCategories.AppearanceCollection) <> 0 Then

			' clear out the existing appearances
			'
			If Not Me._appearances Is Nothing Then
				Me._appearances.Clear()
			End If

			' re-add/initialize the appearances from the source object
			'
			If Not source._appearances Is Nothing Then
				Me.Appearances.CloneAndAppendContents(source._appearances)
			End If
		End If

		' Only copy the ColScrollRegions if the 
		' PropertyCategories.ColScrollRegions bit is set.
		'
		If (propertyCategories And PropertyCategories.ColScrollRegions) <> 0 Then

			If Not source._colScrollRegions Is Nothing Then
				' initialize the column scroll regions based on the 
				' source object's column scroll regions.
				'
				Me.ColScrollRegions.InitializeFrom(source._colScrollRegions, propertyCategories)
				Me._colScrollRegions.DirtyMetrics()

			Else

				If Not Me._colScrollRegions Is Nothing Then
					' clear the col scroll regions
					'
					Me._colScrollRegions.Clear()
				End If

			End If

		End If

		' Only copy the RowScrollRegions if the 
		' PropertyCategories.RowScrollRegions bit is set.
		'
		If (propertyCategories And PropertyCategories.RowScrollRegions) <> 0 Then

			If Not source._rowScrollRegions Is Nothing Then
				' initialize the row scroll regions based on the 
				' source object's row scroll regions.
				'
				Me.RowScrollRegions.InitializeFrom(source._rowScrollRegions, propertyCategories)

			Else

				If Not Me._rowScrollRegions Is Nothing Then
					' clear the row scroll regions
					'
					Me._rowScrollRegions.Clear()
				End If

			End If

		End If

		' Only copy the ValueLists if the 
		' PropertyCategories.ValueLists bit is set.
		'
		If (propertyCategories And PropertyCategories.ValueLists) <> 0 Then

			If Not source._valuelists Is Nothing Then
				Me.ValueLists.InitializeFrom(source._valuelists)
			Else

				If Not Me._valuelists Is Nothing Then
					' clear the valuelists
					'
					Me._valuelists.Clear()
				End If

			End If

		End If

		' Only copy the override settings if the 
		' PropertyCategories.General bit is set.
		'
		If (propertyCategories And PropertyCategories.General) <> 0 Then

			If Not source.overrideObj Is Nothing Then
				Me.Override.InitializeFrom(source.overrideObj, propertyCategories)
			Else
				Me.Override.Reset()
			End If

		End If

		' Only copy the bands if the PropertyCategories.Bands bit is set
		'
		If (propertyCategories And PropertyCategories.Bands) <> 0 Then

			If Not source._bands Is Nothing Then

				Me.Bands.InitializeFrom(source._bands, propertyCategories)

				If IsDisplayLayout OrElse IsPrintLayout OrElse IsExportLayout Then
					Me.ColScrollRegions.DirtyMetrics()
				End If
			End If
		End If

		' Only copy the layout appearances if the 
		' PropertyCategories.General bit is set.
		'
		If (propertyCategories And PropertyCategories.General) <> 0 Then

			' Copy appearances from the source to the appropriate appearance holder.
			'
			If Not source._appearanceHolders Is Nothing Then

				' Update each appearance individually, instead of clearing
				' out the array and replacing it.
				For i As Integer = 0 To source._appearanceHolders.Length - 1

					' If an appearance is already set in the layout, unhook it
					' before it is replaced by the copy.
					If AppearanceHolders(i) IsNot Nothing Then
						RemoveHandler _appearanceHolders(i).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
					End If

					If source._appearanceHolders(i) IsNot Nothing Then

						AppearanceHolders(i) = source._appearanceHolders(i).Clone()

						AppearanceHolders(i).Collection = Me.Appearances

						AddHandler _appearanceHolders(i).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
					Else
						AppearanceHolders(i) = Nothing
					End If
				Next
			Else
				_appearanceHolders = Nothing
			End If
		End If

		' Use 'SynchGridBackColor' to synchronize grid.BackColor property with
		' grid.Appearances.BackColor after copy.
		SynchGridBackColor()

		' Copy the utility keys.
		'
		Me.Key = source.Key

		' Copy the tag if the PropertyCategories.General bit is set.
		'
		If (propertyCategories And PropertyCategories.General) <> 0 AndAlso _
			source.ShouldSerializeTag() Then
			Me.tagValue = source.Tag
		End If

		' Handle the add new box object
		'
		If (propertyCategories And PropertyCategories.General) <> 0 Then

			If Not source._addNewBox Is Nothing Then
				Me.AddNewBox.InitializeFrom(source._addNewBox, propertyCategories)
			Else
				Me.AddNewBox.Reset()
			End If
		End If

		' Handle the group by box object
		'
		If (propertyCategories And PropertyCategories.General) <> 0 Then

			If Not source._groupByBox Is Nothing Then
				Me.GroupByBox.InitializeFrom(source._groupByBox, propertyCategories)
			Else
				Me.GroupByBox.Reset()
			End If
		End If

		' Handle the scrollbar look object
		'
		ScrollBarLook = source.ScrollBarLook.Clone()

		Me.ClearCachedCaptionHeight()

		' And, reset the cached font heights, since they depend on
		' appearances
		'
		Me.cachedBaseFontHeight = 0
		Me.cachedFontHeight = 0

		' Also, init the caption metrics.
		'
		Me.ClearBandRowHeightMetrics(Nothing)

		' Force the UI Element to regenerate
		' what it displays by marking the element dirty!
		'
		DirtyGridElement(True)

		Me.BumpCellChildElementsCacheVersion()
		Me.BumpFixedHeadersVerifyVersion()
		Me.BumpRowLayoutVersion()
		Me.BumpScrollableRowCountVersion()

		If Not _grid Is Nothing Then
			_grid.Invalidate()
		End If
	End Sub 'InitializeFrom
#End Region 'InitializeFrom

#End Region 'Save, Load & Clone

#Region "UI Element Related"

#Region "UIElement"

	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property UIElement() As UltraGridUIElement
		Get
			If Me.element Is Nothing AndAlso Not _grid Is Nothing Then
				element = New UltraGridUIElement(_grid, Me, Me.IsDisplayLayout)
			End If

			Return element
		End Get
	End Property

#End Region

#Region "HasUIElement"

	Friend ReadOnly Property HasUIElement() As Boolean
		Get
			Return Not (element Is Nothing)
		End Get
	End Property

#End Region

#End Region         'UI Element Related

#Region "Main Element Related"

#Region "ClearSelectionStrategies"

	Private Sub ClearSelectionStrategies()

		Me.m_selectionStrategyCell = Nothing
		Me.selectionStrategyColumn = Nothing
		Me.selectionStrategyGroupByRow = Nothing
		Me.m_selectionStrategyRow = Nothing

		If Not Me.overrideObj Is Nothing Then
			Me.overrideObj.ClearSelectionStrategies()
		End If

	End Sub

#End Region

#Region "ClearMainUIElement"

	Friend Sub ClearMainUIElement()

		' When we remove the element, we should reset these so they don't reference elements that
		' are discarded later.
		If Not Me._colScrollRegions Is Nothing Then
			Dim enumerator As ColScrollRegionsCollection.ColScrollRegionEnumerator = Me._colScrollRegions.GetEnumerator()

			While enumerator.MoveNext()
				Dim reg As ColScrollRegion = enumerator.Current

				' Reset the pivot cell to prevent accessing a 
				' disposed cell element when the grid is redrawn.
				reg.SetPivotCell(Nothing)

				' reset the pivot ScrollItem
				reg.SetPivotItem(Nothing)
			End While
		End If

		' ... and for the row ScrollRegions as well
		If Me._rowScrollRegions IsNot Nothing Then
			Dim enumerator As RowScrollRegionsCollection.RowScrollRegionEnumerator = Me._rowScrollRegions.GetEnumerator()

			While enumerator.MoveNext()
				Dim reg As RowScrollRegion = enumerator.Current

				' reset the pivot ScrollItem and the first row
				reg.SetPivotItem(Nothing)
				reg.FirstRow = Nothing
			End While
		End If

		Me.ClearSelectionStrategies()

		' If the grid has allocated its selected collection, clear
		' the selection.
		'
		Dim gridControl As UltraGrid = TryCast(Me._grid, UltraGrid)

		If (Not gridControl Is Nothing) AndAlso gridControl.HasSelectedBeenAllocated Then

			gridControl.Selected.ClearAllSelected()
		End If


		' clear out any cached editors and active control since we are 
		' dumping the row in which they existed
		DisposeCachedEditors()


		' Get rid of the element
		If Not element Is Nothing Then

			element.Dispose()
			element = Nothing


			Dim gridElement As UltraGridUIElement = UIElement

			' Call InternalInitializeRect to force the child elements 
			' collection to get re-populated with the display elements
			'
			If Not gridElement Is Nothing AndAlso _
				Not Me.Disposed Then
				gridElement.InternalInitializeRect(True)
			End If

		End If
	End Sub

#End Region

#End Region         ' Main Element Related

#Region "DeselectAllBands"

	Friend Sub DeselectAllBands()
		If Not Me._bands Is Nothing Then
			Dim count As Integer = Me._bands.Count
		End If
	End Sub

#End Region

#Region "ScrollBarLook Related"

#Region "ScrollBarLook"

	<Infragistics.Shared.LocalizedDescriptionAttribute("LD_ListIndexComparer_P_ScrollBarLook")> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
	<LocalizedCategory("LC_Appearance")> _
	Public Property ScrollBarLook() As Infragistics.Win.UltraWinScrollBar.ScrollBarLook
		Get
			If (Me._scrollbarLook Is Nothing OrElse Me._scrollbarLook.Disposed) Then
				Me._scrollbarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook(Me.Appearances)

				AddHandler _scrollbarLook.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler

				_scrollbarLook.InitializeAppearances(Me.Appearances)

				' Hook the individual ScrollBarInfo objects
				' up to the ScrollBarLook.
				Me.ReInitializeScrollBarLook()
			End If

			Return Me._scrollbarLook
		End Get
		Set(ByVal value As Infragistics.Win.UltraWinScrollBar.ScrollBarLook)

			If Me._scrollbarLook Is value Then
				Return
			End If

			If Not Me._scrollbarLook Is Nothing Then
				' Remove the property change notifications we hooked up to.
				'
				RemoveHandler _scrollbarLook.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
			End If

			Me._scrollbarLook = value

			' Hook the individual ScrollBarInfo objects
			' up to the ScrollBarLook.
			'
			Me.ReInitializeScrollBarLook()

			If Not Me._scrollbarLook Is Nothing Then
				' Setup the property change notifications
				'
				AddHandler _scrollbarLook.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler

				_scrollbarLook.InitializeAppearances(Me.Appearances)
			End If

			' Let the grid know that the scrollbar look has changed.
			'
			NotifyPropChange(PropertyIds.ScrollBarLook, Nothing)
		End Set
	End Property

	Private Sub ReInitializeScrollBarLook()

		If Not Me._colScrollRegions Is Nothing Then
			Dim enumerator As ColScrollRegionsCollection.ColScrollRegionEnumerator = Me.ColScrollRegions.GetEnumerator()

			While enumerator.MoveNext()
				Dim cregion As ColScrollRegion = enumerator.Current
				cregion.ScrollBarInfo.ScrollBarLook = Me._scrollbarLook
			End While
		End If

		' ... and for the row ScrollRegions as well
		If Me._rowScrollRegions IsNot Nothing Then
			Dim enumerator As RowScrollRegionsCollection.RowScrollRegionEnumerator = Me.RowScrollRegions.GetEnumerator()

			While enumerator.MoveNext()
				Dim rregion As RowScrollRegion = enumerator.Current
				rregion.ScrollBarInfo.ScrollBarLook = Me._scrollbarLook
			End While
		End If

	End Sub

#End Region 'ScrollBarLook

#Region "ShouldSerializeScrollBarLook"

	Protected Function ShouldSerializeScrollBarLook() As Boolean
		Return (Not Me._scrollbarLook Is Nothing AndAlso _
		        Me._scrollbarLook.ShouldSerialize())
	End Function

#End Region 'ShouldSerializeScrollBarLook

#Region "ResetScrollBarLook"

	<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
	Public Sub ResetScrollBarLook()
		If Not Me._scrollbarLook Is Nothing Then
			Me.ScrollBarLook.Reset()
		End If
	End Sub

#End Region 'ResetScrollBarLook

#End Region 'ScrollBarLook Related

#Region "Internal Properties for the editWithMask"

	Friend Property DontFireCellChangeEvent() As Boolean
		Get
			Return _dontFireCellChangeEvent
		End Get
		Set(ByVal Value As Boolean)
			_dontFireCellChangeEvent = Value
		End Set
	End Property


	' Stores the last CancelableAutoSizeEditEventArgs returned from firing the
	' BeforeAutoSizeEdit event
	'
	Friend Property LastAutoSizeEditEventArgs() As CancelableAutoSizeEditEventArgs
		Get
			Return _lastAutoSizeEditEventArgs
		End Get
		Set(ByVal Value As CancelableAutoSizeEditEventArgs)
			_lastAutoSizeEditEventArgs = Value
		End Set
	End Property

	Friend Property EmbeddableElementBeingEdited() As EmbeddableUIElementBase
		Get
			Return _embeddableElementBeingEdited
		End Get
		Set(ByVal value As EmbeddableUIElementBase)
			_embeddableElementBeingEdited = value

			If _embeddableElementBeingEdited Is Nothing Then
				EmbeddableElementBeingEdited_ColScrollRegion = Nothing
				EmbeddableElementBeingEdited_RowScrollRegion = Nothing
			End If
		End Set
	End Property

	Friend Property EmbeddableElementBeingEdited_RowScrollRegion() As RowScrollRegion
		Get
			Return _embeddableElementBeingEdited_RowScrollRegion
		End Get
		Set(ByVal value As RowScrollRegion)
			_embeddableElementBeingEdited_RowScrollRegion = value
		End Set
	End Property

	Friend Property EmbeddableElementBeingEdited_ColScrollRegion() As ColScrollRegion
		Get
			Return _embeddableElementBeingEdited_ColScrollRegion
		End Get
		Set(ByVal value As ColScrollRegion)
			_embeddableElementBeingEdited_ColScrollRegion = value
		End Set
	End Property

#End Region	' Internal Properties for the editWithMask

#Region "CancellingEditOperationFlag Property"

	Friend Property CancellingEditOperationFlag() As Boolean
		Get
			Return _cancellingEditOperationFlag
		End Get
		Set(ByVal Value As Boolean)
			_cancellingEditOperationFlag = Value
		End Set
	End Property

#End Region	' CancellingEditOperationFlag Property

#Region "ForceExitEditOperationFlag Property"

	Friend Property ForceExitEditOperationFlag() As Boolean
		Get
			Return _forceExitEditOperationFlag
		End Get
		Set(ByVal Value As Boolean)
			_forceExitEditOperationFlag = Value
		End Set
	End Property

#End Region	' ForceExitEditOperationFlag Property

#Region "Editors in edit mode"


#Region "CellInEditMode"

	Friend ReadOnly Property CellInEditMode() As UltraGridCell
		Get
			Dim cell As UltraGridCell = Me.ActiveCell

			If Not cell Is Nothing AndAlso cell.IsInEditMode Then
				Return cell
			End If

			Return Nothing
		End Get

	End Property

#End Region

#Region "EditorInEditMode"

	Friend ReadOnly Property EditorInEditMode() As EmbeddableEditorBase
		Get
			Dim editCell As UltraGridCell = Me.CellInEditMode

			If (Not editCell Is Nothing) Then
				Dim editor As EmbeddableEditorBase = editCell.EditorResolved

				If (Not editor Is Nothing AndAlso editor.IsInEditMode) Then
					Return editor
				End If

			End If

			Return Nothing
		End Get
	End Property

#End Region

#Region "HookIntoEditor"
	Friend Sub HookIntoEditor(ByVal editor As EmbeddableEditorBase)

		If lastHookedEditor Is editor Then
			Return
		End If

		Me.UnHookFromEditor()

		lastHookedEditor = editor

		AddHandler lastHookedEditor.BeforeEnterEditMode, Me.EmbeddableEditor_BeforeEnterEditModeEventHandler
		AddHandler lastHookedEditor.AfterEnterEditMode, Me.EmbeddableEditor_AfterEnterEditModeEventHandler

		AddHandler lastHookedEditor.BeforeExitEditMode, Me.EmbeddableEditor_BeforeExitEditModeEventHandler
		AddHandler lastHookedEditor.AfterExitEditMode, Me.EmbeddableEditor_AfterExitEditModeEventHandler

		If lastHookedEditor.SupportsDropDown Then
			AddHandler lastHookedEditor.BeforeDropDown, Me.EmbeddableEditor_BeforeDropDownEventHandler
			AddHandler lastHookedEditor.AfterCloseUp, Me.EmbeddableEditor_AfterCloseupEventHandler
			AddHandler lastHookedEditor.SelectionChanged, Me.EmbeddableEditor_SelectionChangedEventHandler
		End If


		' now setup the keydown, keyup and keypress events so the grid 
		' looks like it is forwarding these events from the edit control
		' hosted by the cell/row/col or edit area
		'
		AddHandler lastHookedEditor.KeyDown, Me.EmbeddableEditor_KeyDownEventHandler
		AddHandler lastHookedEditor.KeyUp, Me.EmbeddableEditor_KeyUpEventHandler
		AddHandler lastHookedEditor.KeyPress, Me.EmbeddableEditor_KeyPressEventHandler

	End Sub

#End Region

#Region "UnHook"

	Friend Sub UnHookFromEditor()

		If Not lastHookedEditor Is Nothing Then

			RemoveHandler lastHookedEditor.BeforeEnterEditMode, Me.EmbeddableEditor_BeforeEnterEditModeEventHandler
			RemoveHandler lastHookedEditor.AfterEnterEditMode, Me.EmbeddableEditor_AfterEnterEditModeEventHandler

			RemoveHandler lastHookedEditor.BeforeExitEditMode, Me.EmbeddableEditor_BeforeExitEditModeEventHandler
			RemoveHandler lastHookedEditor.AfterExitEditMode, Me.EmbeddableEditor_AfterExitEditModeEventHandler

			If lastHookedEditor.SupportsDropDown Then
				RemoveHandler lastHookedEditor.BeforeDropDown, Me.EmbeddableEditor_BeforeDropDownEventHandler
				RemoveHandler lastHookedEditor.AfterCloseUp, Me.EmbeddableEditor_AfterCloseupEventHandler
				RemoveHandler lastHookedEditor.SelectionChanged, Me.EmbeddableEditor_SelectionChangedEventHandler
			End If

			RemoveHandler lastHookedEditor.KeyDown, Me.EmbeddableEditor_KeyDownEventHandler
			RemoveHandler lastHookedEditor.KeyUp, Me.EmbeddableEditor_KeyUpEventHandler
			RemoveHandler lastHookedEditor.KeyPress, Me.EmbeddableEditor_KeyPressEventHandler

			lastHookedEditor = Nothing
		End If

	End Sub
#End Region

#Region "EmbeddableEditor_KeyDownEventHandler"
	Friend ReadOnly Property EmbeddableEditor_KeyDownEventHandler() As System.Windows.Forms.KeyEventHandler
		Get
			If _embeddableEditor_KeyDownEventHandler Is Nothing Then
				_embeddableEditor_KeyDownEventHandler = New System.Windows.Forms.KeyEventHandler(AddressOf Me.OnEditorKeyDown)
			End If

			Return _embeddableEditor_KeyDownEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_KeyUpEventHandler"
	Friend ReadOnly Property EmbeddableEditor_KeyUpEventHandler() As System.Windows.Forms.KeyEventHandler
		Get
			If _embeddableEditor_KeyUpEventHandler Is Nothing Then
				_embeddableEditor_KeyUpEventHandler = New System.Windows.Forms.KeyEventHandler(AddressOf Me.OnEditorKeyUp)
			End If

			Return _embeddableEditor_KeyUpEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_KeyPressEventHandler"
	Friend ReadOnly Property EmbeddableEditor_KeyPressEventHandler() As System.Windows.Forms.KeyPressEventHandler
		Get
			If _embeddableEditor_KeyPressEventHandler Is Nothing Then
				_embeddableEditor_KeyPressEventHandler = New System.Windows.Forms.KeyPressEventHandler(AddressOf Me.OnEditorKeyPress)
			End If

			Return _embeddableEditor_KeyPressEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_AfterExitEditModeEventHandler"
	Friend ReadOnly Property EmbeddableEditor_AfterExitEditModeEventHandler() As System.EventHandler
		Get
			If _embeddableEditor_AfterExitEditModeEventHandler Is Nothing Then
				_embeddableEditor_AfterExitEditModeEventHandler = New System.EventHandler(AddressOf Me.OnEditorAfterExitEditMode)
			End If

			Return _embeddableEditor_AfterExitEditModeEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_BeforeExitEditModeEventHandler"
	Friend ReadOnly Property EmbeddableEditor_BeforeExitEditModeEventHandler() As Infragistics.Win.BeforeExitEditModeEventHandler
		Get
			If _embeddableEditor_BeforeExitEditModeEventHandler Is Nothing Then
				_embeddableEditor_BeforeExitEditModeEventHandler = New Infragistics.Win.BeforeExitEditModeEventHandler(AddressOf Me.OnEditorBeforeExitEditMode)
			End If

			Return _embeddableEditor_BeforeExitEditModeEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_AfterEnterEditModeEventHandler"
	Friend ReadOnly Property EmbeddableEditor_AfterEnterEditModeEventHandler() As System.EventHandler
		Get
			If _embeddableEditor_AfterEnterEditModeEventHandler Is Nothing Then
				_embeddableEditor_AfterEnterEditModeEventHandler = New System.EventHandler(AddressOf Me.OnEditorAfterEnterEditMode)
			End If

			Return _embeddableEditor_AfterEnterEditModeEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_BeforeEnterEditModeEventHandler"
	Friend ReadOnly Property EmbeddableEditor_BeforeEnterEditModeEventHandler() As System.ComponentModel.CancelEventHandler
		Get
			If _embeddableEditor_BeforeEnterEditModeEventHandler Is Nothing Then
				_embeddableEditor_BeforeEnterEditModeEventHandler = New System.ComponentModel.CancelEventHandler(AddressOf Me.OnEditorBeforeEnterEditMode)
			End If

			Return _embeddableEditor_BeforeEnterEditModeEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_BeforeDropDownEventHandler"
	Friend ReadOnly Property EmbeddableEditor_BeforeDropDownEventHandler() As System.ComponentModel.CancelEventHandler
		Get
			If _embeddableEditor_BeforeDropDownEventHandler Is Nothing Then
				_embeddableEditor_BeforeDropDownEventHandler = New System.ComponentModel.CancelEventHandler(AddressOf Me.OnEditorBeforeDropDown)
			End If

			Return _embeddableEditor_BeforeDropDownEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_AfterCloseupEventHandler"
	Friend ReadOnly Property EmbeddableEditor_AfterCloseupEventHandler() As System.EventHandler
		Get
			If _embeddableEditor_AfterCloseupEventHandler Is Nothing Then
				_embeddableEditor_AfterCloseupEventHandler = New System.EventHandler(AddressOf Me.OnEditorAfterCloseup)
			End If

			Return _embeddableEditor_AfterCloseupEventHandler
		End Get
	End Property
#End Region

#Region "EmbeddableEditor_SelectionChangedEventHandler"
	Friend ReadOnly Property EmbeddableEditor_SelectionChangedEventHandler() As System.EventHandler
		Get
			If _embeddableEditor_SelectionChangedEventHandler Is Nothing Then
				_embeddableEditor_SelectionChangedEventHandler = New System.EventHandler(AddressOf Me.OnEditorSelectionChanged)
			End If

			Return _embeddableEditor_SelectionChangedEventHandler
		End Get
	End Property
#End Region

#Region "OnEditorBeforeDropDown"
	Friend Sub OnEditorBeforeDropDown(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		Dim cell As UltraGridCell = Me.ActiveCell

		If cell Is Nothing OrElse Not cell.IsInEditMode Then
			Return
		End If

		If Not cgrid Is Nothing Then
			' Get the row filter drop down from the grid.
			If cell.IsFilterRowCell Then
				Dim filterRow As UltraGridFilterRow = DirectCast(cell.Row, UltraGridFilterRow)
				Dim filterCol As UltraGridColumn = cell.Column

				Dim operandStyle As FilterOperandStyle = filterCol.FilterOperandStyleResolved
				Dim filterDropDown As ValueList = cgrid.FilterDropDown
				If filterDropDown IsNot Nothing AndAlso _
					filterDropDown.ValueListItems.Count <= 0 AndAlso _
					(FilterOperandStyle.Combo = operandStyle OrElse _
					 FilterOperandStyle.DropDownList = operandStyle) Then

					Dim applyPerRows As Boolean = (RowFilterMode.AllRowsInBand = filterRow.Band.RowFilterModeResolved)
					' Load the filter values into the drop down.
					filterRow.Band.LoadFilterValueListHelper(filterDropDown, If(applyPerRows, Nothing, filterRow.ParentCollection), filterCol, False)
					Dim args As New BeforeRowFilterDropDownEventArgs(filterCol, If(applyPerRows, Nothing, filterRow.ParentCollection), filterDropDown)
					cgrid.FireCommonEvent(CommonEventIds.BeforeRowFilterDropDown, args)

					If args.Cancel Then
						e.Cancel = True
					End If
					Return
				End If
			End If

			Dim cancelableEventArgs As New CancelableCellEventArgs(cell)
			cgrid.FireEvent(GridEventIds.BeforeCellListDropDown, cancelableEventArgs)

			e.Cancel = cancelableEventArgs.Cancel
		End If

	End Sub
#End Region

#Region "OnEditorSelectionChanged"
	Friend Sub OnEditorSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		Dim cell As UltraGridCell = Me.ActiveCell

		If cell Is Nothing OrElse Not cell.IsInEditMode Then
			Return
		End If

		If cell.IsFilterRowCell Then
			Dim filterCell As UltraGridFilterCell = DirectCast(cell, UltraGridFilterCell)
			filterCell.OnOperandSelectionChanged(sender, e)
		End If

		If Not cgrid Is Nothing Then
			' fire the event
			Dim ec As New CellEventArgs(cell)
			cgrid.FireEvent(GridEventIds.CellListSelect, ec)
		End If

	End Sub
#End Region

#Region "OnEditorAfterCloseup"
	Friend Sub OnEditorAfterCloseup(ByVal sender As Object, ByVal e As EventArgs)
		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		Dim cell As UltraGridCell = Me.ActiveCell

		If cell Is Nothing OrElse Not cell.IsInEditMode Then
			Return
		End If

		If Not cgrid Is Nothing Then
			' fire the event
			Dim ec As New CellEventArgs(cell)
			cgrid.FireEvent(GridEventIds.AfterCellListCloseUp, ec)
		End If

	End Sub
#End Region

#Region "OnEditorKeyDown"
	Friend Sub OnEditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		cgrid.OnKeyDownForwarded(e)
	End Sub
#End Region

#Region "OnEditorKeyUp"
	Friend Sub OnEditorKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		cgrid.OnKeyUpForwarded(e)
	End Sub
#End Region

#Region "OnEditorKeyPress"
	Friend Sub OnEditorKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		cgrid.OnKeyPressForwarded(e)
	End Sub
#End Region

#Region "OnEditorBeforeEnterEditMode"

	Friend Sub OnEditorBeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

		_forceExitEditOperationFlag = False
		_cancellingEditOperationFlag = False


		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)


		' fire the event on the grid
		If Not cgrid Is Nothing Then
			cgrid.FireEvent(GridEventIds.BeforeEnterEditMode, e)
		End If


		Dim cell As UltraGridCell = Me.ActiveCell
		If Not e.Cancel AndAlso _
			Not (cgrid Is Nothing OrElse cell Is Nothing) AndAlso _
			DefaultableBoolean.True = cell.Column.AutoSizeEdit Then

			LastAutoSizeEditEventArgs = Nothing
			Dim autoSizeArgs As New CancelableAutoSizeEditEventArgs(cell.Column.AutoSizeEdit)

			cgrid.FireEvent(GridEventIds.BeforeAutoSizeEdit, autoSizeArgs)

			If Not autoSizeArgs.Cancel Then
				LastAutoSizeEditEventArgs = autoSizeArgs
			End If
		End If


	End Sub

#End Region

#Region "OnEditorAfterEnterEditMode"

	Friend Sub OnEditorAfterEnterEditMode(ByVal sender As Object, ByVal e As EventArgs)

		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		Dim cell As UltraGridCell = Me.ActiveCell
		If cell Is Nothing Then
			Return
		End If

		cell.OnAfterCellEnterEditMode()

		' fire the event on the grid
		If Not cgrid Is Nothing Then
			cgrid.FireEvent(GridEventIds.AfterEnterEditMode, e)
		End If

	End Sub

#End Region

#Region "OnEditorBeforeExitEditMode"

	Friend Sub OnEditorBeforeExitEditMode(ByVal sender As Object, ByVal e As Infragistics.Win.BeforeExitEditModeEventArgs)

		' cache the grid locally
		'
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		' Only fire the BeforeExitEditMode event if the cell is in edit mode.
		' Otherwise just let the editor exit edit mode without firing the event,
		' so that the event is not fired a second time for the same edit.
		'
		If Not (cgrid Is Nothing OrElse Me.CellInEditMode Is Nothing) Then
			Dim exitArgs As BeforeExitEditModeEventArgs = New BeforeExitEditModeEventArgs(Me.ForceExitEditOperationFlag, Me.CancellingEditOperationFlag)
			cgrid.FireEvent(GridEventIds.BeforeExitEditMode, exitArgs)

			If Not Me.ForceExitEditOperationFlag Then
				e.Cancel = exitArgs.Cancel
			End If

			If e.Cancel AndAlso Not Me.ForceExitEditOperationFlag Then
				Return
			End If
		End If

		' only commit the cell value if we aren't currently trying to cancel editing
		'
		If Not Me.CancellingEditOperationFlag Then

			Dim activatedCell As UltraGridCell = Me.CellInEditMode

			If Not ( _
				activatedCell Is Nothing) Then

				Dim wasCancelled As Boolean = False

				' If the commit fails and wasCancelled is true, keep
				' the editor in edit mode unless exiting is forced.
				'
				If Not activatedCell.CommitEditValue(wasCancelled, True) Then

					If wasCancelled AndAlso Not Me.ForceExitEditOperationFlag Then
						e.Cancel = True
						Return
					End If
				End If
			End If
		End If


	End Sub

#End Region

#Region "OnEditorAfterExitEditMode"

	Friend Sub OnEditorAfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs)

		Dim activatedCell As UltraGridCell = Me.ActiveCell

		' Notify the cell that the mode was exited before we fire the grid event.
		' This way the cell can perform its tasks and we won't be reentered.
		'
		If Not activatedCell Is Nothing Then

			' alert the cell so it can do whatever it wants to do
			activatedCell.OnAfterCellExitEditMode()
		End If


		EmbeddableElementBeingEdited = Nothing

		_forceExitEditOperationFlag = False
		_cancellingEditOperationFlag = False

		' We need to reset this so that in case the edit cell is reactivated by tabbing
		' we allow the cell's enter event handlers to be called.
		'
		_lastAutoSizeEditEventArgs = Nothing

		' cache the grid locally
		Dim cgrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

		' fire the event on the grid
		If Not cgrid Is Nothing Then
			cgrid.editorWantedLastKeyDown = False
			cgrid.FireEvent(GridEventIds.AfterExitEditMode, e)
		End If


	End Sub

#End Region

#End Region 'Editors in edit mode

#Region "RemoveTabKeyActions"

	Friend Sub RemoveTabKeyActions(ByVal keyActionMappings As Infragistics.Win.UltraWinMaskedEdit.KeyActionMappings)
		If keyActionMappings IsNot Nothing Then
			For index As Integer = keyActionMappings.Count - 1 To 0 Step -1
				If Keys.Tab = keyActionMappings(index).KeyCode Then
					DirectCast(keyActionMappings, KeyActionMappingsBase).Remove(index)
				End If
			Next
		End If
	End Sub

#End Region

#Region "EditorWithMask"

	Friend ReadOnly Property EditorWithMask() As EditorWithMask
		Get
			If (_editorWithMask Is Nothing) Then
				_editorWithMask = New EditorWithMask()

				' hook the InvalidChar and InvalidOperation events
				AddHandler _editorWithMask.InvalidChar, AddressOf Me.OnMaskEditControlInvalidChar
				AddHandler _editorWithMask.InvalidOperation, AddressOf Me.OnMaskEditControlInvalidOperation

				RemoveTabKeyActions(_editorWithMask.KeyActionMappings)
			End If

			Return _editorWithMask
		End Get
	End Property

#End Region


End Class
