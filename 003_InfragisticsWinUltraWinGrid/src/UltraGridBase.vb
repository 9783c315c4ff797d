' Implements the shared base for the grid and combo controls: it owns the display layout and the
' preset layouts, binds to a data source through the binding context, tracks the active row and
' active scroll regions, and takes part in a calc manager. Data flows from DataSource, DataMember
' or SetDataBinding into Set_ListManager, which fetches a BindingManagerBase, hooks ListChanged on
' an IBindingList and tells the layout to rebuild; ListChanged comes back through
' BindingListChanged to run that path again. Designer loading runs BeginInit, EndInit and then
' VerifyDataSourceAttached, at design time once the designer host finishes loading or its
' transaction closes, otherwise from OnCreateControl; that method also registers with the calc
' manager. Changing the active row can be delayed through TempActiveRow and a one-second timer.
' Derived classes supply event firing, key actions and the active-row change logic through
' MustOverride members.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid.Design

''' <summary>
''' Base class for the <see cref="UltraGrid"/> and <see cref="UltraCombo"/> classes.
''' </summary>
<LocalizedUltraPropertyPageAttribute("PropertyPageCaptionGroupsAndColumns", "Infragistics.Win.UltraWinGrid.Design.UltraGridGroupColumnsPropControl, Infragistics.Win.UltraWinGrid.v5.2.Design, Version=5.2.20052.1039, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb")> _
<DesignerSerializer(GetType(UltraCodeDomSerializer), GetType(CodeDomSerializer))> _
Public MustInherit Class UltraGridBase

	Inherits UltraControlBase
	Implements IUIElementTextProvider, IUIElementProvider, ISupportInitialize, IGridDesignInfo, ICodeDomSerializable, ISupportPresets, IUltraCalcParticipant

	''' <summary>
	''' Exposes the DoubleBuffer control-style flag to other classes in the assembly; the
	''' constructor below sets this style to False for the control itself.
	''' </summary>
	Friend Const DoubleBufferControlStyle As ControlStyles = ControlStyles.DoubleBuffer

#Region "Member Variables"

	' The display layout of the grid and the collection of "preset" layouts.
	'
	Private gridLayout As UltraGridDisplayLayout = Nothing
	''' <summary>
	''' Created lazily by the Layouts getter; ShouldSerializeLayouts, ResetLayouts, EndInit and
	''' Dispose test this field directly so that asking about the collection never creates an empty
	''' one.
	''' </summary>
	Private layoutsValue As LayoutsCollection = Nothing

	' Flag used to determine if the control is being painted for the first time
	'
	Private firstDrawValue As Boolean = True

	' A flag indicating that the object is inside the BeginInit/EndInit
	' block used by the designer
	'
	Private initializingValue As Boolean = False

	''' <summary>
	''' Set by FireInitializeLayout and cleared through ResetInitializeLayoutFiredFlag whenever the
	''' data source, data member or list schema changes, so the InitializeLayout event can fire
	''' again for the rebuilt bands.
	''' </summary>
	Private initializeLayoutFiredValue As Boolean = False

	' A flag indicating that the object is being drawn
	'
	Protected drawingValue As Boolean = False

	' The object used to fill the grid with data
	'
	Private dataSourceValue As Object = Nothing
	''' <summary>
	''' The DataMember setter stores Nothing as String.Empty, but SetDataBindingHelper,
	''' IGridDesignInfo_ExtractDataStructure and Dispose write this field directly and can leave it
	''' Nothing, so code comparing it checks for Nothing first.
	''' </summary>
	Private dataMemberValue As String = String.Empty

	' The binding manager that we obtain from binding context
	' based on the data source and data member
	'
	Private bindingManagerValue As BindingManagerBase = Nothing

	' Flag used to know when we are inside Set_ListManager.
	'
	Friend inSet_ListManager As Boolean = False

	''' <summary>
	''' Cached active column region. The ActiveColScrollRegion getter refills it from
	''' FirstVisibleRegion when it is Nothing or disposed, and GetActiveColScrollRegion refills it
	''' from DefaultActiveRegion when it is Nothing.
	''' </summary>
	Private activeColScrollRegionValue As ColScrollRegion = Nothing
	''' <summary>
	''' Cached active row region; the ActiveRowScrollRegion getter refills it from
	''' FirstVisibleRegion when it is Nothing or disposed.
	''' </summary>
	Private activeRowScrollRegionValue As RowScrollRegion = Nothing

	''' <summary>
	''' The active row as last stored. Derived classes read it directly to avoid the validity check
	''' in the ActiveRow getter, which can exit edit mode and clear the row as a side effect.
	''' </summary>
	Protected currentActiveRow As UltraGridRow = Nothing

	''' <summary>
	''' A row waiting to become active. SetTempActiveRow starts the paint timer for it and
	''' PaintTimer_Tick promotes it to the active row when the timer fires.
	''' </summary>
	Private tempActiveRowValue As UltraGridRow = Nothing

	''' <summary>
	''' Created on the first non-null TempActiveRow assignment rather than in the constructor;
	''' Dispose stops it, unhooks Tick and disposes it.
	''' </summary>
	Private paintTimer As System.Windows.Forms.Timer = Nothing

	' Indicates whether the pending temp active row should be scrolled into view.
	Friend tempActiveRow_ScrollIntoView As Boolean = False

	' Image list control from which the images will come
	'
	Private imageListValue As ImageList = Nothing

	' Variable used to cache our prop change notification callback
	'
	Private subObjectPropChangeHandlerValue As SubObjectPropChangeEventHandler = Nothing

	''' <summary>
	''' Re-entrance guard for VerifyActiveRowValid: exiting edit mode and clearing the row there can
	''' read ActiveRow again, and this flag stops that nested read from repeating the cleanup.
	''' </summary>
	Private in_getActiveRow As Boolean = False

	''' <summary>
	''' Re-entrance guard for VerifyDataSourceAttached, which calls Set_ListManager and layout code
	''' that can lead back into it.
	''' </summary>
	Private in_VerifyDataSourceAttached As Boolean = False

	' Set on the first call to BeginInit at design-time and reset when EndInit
	' is called, so we know when the control needs to be reset to its default
	' state before it is populated again from the data source.
	Private endInitDuringDesignModeRecieved As Boolean = True

#End Region

#Region "Designer Performance Enhancements"

	''' <summary>
	''' True between the ICodeDomSerializable BeforeSerialize and AfterSerialize callbacks; read
	''' through IsSerializing.
	''' </summary>
	Private isSerializingValue As Boolean = False

	' A way to suspend row synchronization, for example when adding rows from template.
	'
	Private rowSynchronizationSuspendedValue As Boolean = False

	' A way to suspend summary updates and a way to resume summary updates.
	' 
	Private summaryUpdatesSuspendedValue As Boolean = False

#End Region

#Region "Constructor/Destructor"

	''' <summary>
	''' The manager assigned through the CalcManager property; it can differ from the one the grid
	''' is actually registered with until RegisterWithCalcManager runs.
	''' </summary>
	Private calcManagerValue As IUltraCalcManager = Nothing

	''' <summary>
	''' The manager the grid is currently registered with, or Nothing. RegisterWithCalcManager
	''' compares it with calcManagerValue to skip registering twice, and UnRegisterFromCalcManager
	''' removes the grid from this one.
	''' </summary>
	Private lastCalcManagerGridRegisteredTo As IUltraCalcManager = Nothing

	''' <summary>
	''' Set through IGridDesignInfo.DesignMode; when True the shadowing DesignMode property reports
	''' design mode even if the control's site does not.
	''' </summary>
	Private forceDesignMode As Boolean = False

	' The filter dropdown is available on both the grid and the combo.
	' 
	Protected filterDropDownValue As ValueList = Nothing

	Friend tmp As Integer = 0

	''' <summary>
	''' While True, OnPropertyChanged swallows every notification. It is raised during the layout
	''' reset in BeginInit and while the data source is attached at design time.
	''' </summary>
	Private preventPropChangeNotification As Boolean = False

	''' <summary>
	''' Creates the display layout first and links it back to this control, so DisplayLayout is
	''' non-null from construction until Dispose. Then sets the control styles and subscribes to the
	''' layout's sub-object changes, which OnSubObjectPropChanged forwards as DisplayLayout property
	''' changes.
	''' </summary>
	Protected Sub New()
		Me.gridLayout = New UltraGridDisplayLayout()

		' inform layout object about which grid is
		' associated with it
		'
		Me.gridLayout.InitGrid(Me)

		'Control Style Settings
		Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
		' AllPaintingInWmPaint and ResizeRedraw make all painting happen in WM_PAINT and repaint
		' the whole control on resize; Selectable lets it take focus; StandardClick and
		' StandardDoubleClick let the base class raise Click and DoubleClick.
		Me.SetStyle(ControlStyles.ResizeRedraw, True)
		Me.SetStyle(ControlStyles.Selectable, True)
		Me.SetStyle(ControlStyles.DoubleBuffer, False)
		Me.SetStyle(ControlStyles.StandardClick, True)
		Me.SetStyle(ControlStyles.StandardDoubleClick, True)

		' Subscribe to the layout's SubObjectPropChanged event. This
		' would let us know if certain properties of the layout or
		' any of its subobjects changed.
		'
		AddHandler Me.gridLayout.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
	End Sub

	''' <summary>
	''' Releases resources in a fixed order: the timer is stopped first so no Tick runs against a
	''' half-disposed control, the calc manager is released while the layout still exists because
	''' RootReference reads DisplayLayout.CalcReference, then the layout is disposed and the
	''' remaining references are dropped. Unhooking from the data source, binding manager and
	''' layouts is wrapped in Try blocks because those objects may already be disposed. Setting
	''' CalcManager to Nothing runs even when disposing is False.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Since the timer is enabled only on the UltraGrid, make sure it is stopped
		' and released so it doesn't leak.
		' 
		If disposing AndAlso Me.paintTimer IsNot Nothing Then
			' Disabled before the handler is removed so that no Tick can fire between the two
			' steps.
			Me.paintTimer.Enabled = False
			RemoveHandler Me.paintTimer.Tick, AddressOf Me.PaintTimer_Tick
			Me.paintTimer.Dispose()
			Me.paintTimer = Nothing
		End If

		' Unregister from calc manager before the layout is disposed.
		'
		Me.CalcManager = Nothing

		' After this block DisplayLayout returns Nothing, which PaintTimer_Tick, Rows,
		' VerifyDataSourceAttached, Set_ListManager and RootReference all check for.
		If disposing AndAlso Me.gridLayout IsNot Nothing Then
			' Unsubscribe from the SubObjectPropChanged event of the layout.
			' 
			RemoveHandler Me.gridLayout.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged

			' Dispose the layout object
			'
			Me.gridLayout.Dispose()
			Me.gridLayout = Nothing
		End If

		If disposing Then
			' Additional objects that should be released
			' (Member Variables)
			Me.activeColScrollRegionValue = Nothing
			Me.activeRowScrollRegionValue = Nothing
			Me.currentActiveRow = Nothing
			Me.tempActiveRowValue = Nothing

			Try
				' The dataSource may already be disposed when we get here, in which
				' case an exception may be thrown.
				'
				If TypeOf Me.dataSourceValue Is IComponent Then
					RemoveHandler CType(Me.dataSourceValue, IComponent).Disposed, AddressOf Me.DataSource_Disposed
				End If
			Catch
			End Try
			Me.dataSourceValue = Nothing
			Me.dataMemberValue = Nothing

			Try
				' Removes the ListChanged handler from the old list; it is a no-op unless the
				' manager is a CurrencyManager over an IBindingList.
				Me.UnhookFromBindingManager(Me.bindingManagerValue)
			Catch
			End Try
			Me.bindingManagerValue = Nothing

			Try
				If Me.layoutsValue IsNot Nothing Then
					' Removes the same cached delegate instance that the Layouts getter added.
					RemoveHandler Me.layoutsValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Me.layoutsValue = Nothing
			Catch
			End Try
		End If

		' The base class is disposed last, after this class has released everything it holds.
		MyBase.Dispose(disposing)
	End Sub

#End Region

#Region "Layouts"

	' Cache the prop change notification callback so that a new delegate isn't
	' created for every property change notification.
	'
	Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
		Get
			' Created once and reused, so AddHandler and RemoveHandler on the layouts collection
			' always pass the same delegate instance.
			If Me.subObjectPropChangeHandlerValue Is Nothing Then
				Me.subObjectPropChangeHandlerValue = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
			End If

			Return Me.subObjectPropChangeHandlerValue
		End Get
	End Property

	''' <summary>
	''' Returns a collection of preset layouts that can be applied to the grid.
	''' </summary>
	<LocalizedDescription("LD_UltraGridBase_P_Layouts"), _
	DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
	LocalizedCategory("LC_Layout")> _
	Public ReadOnly Property Layouts() As LayoutsCollection
		Get
			' On first access the collection is created, linked to this grid and subscribed, so
			' its changes reach OnSubObjectPropChanged and are reported as a Layouts property
			' change.
			If Me.layoutsValue Is Nothing Then
				Me.layoutsValue = New LayoutsCollection()

				Me.layoutsValue.InitGrid(Me)

				AddHandler Me.layoutsValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			Return Me.layoutsValue
		End Get
	End Property

	''' <summary>
	''' Tests the field before the property so that the serialization check never creates the
	''' collection; an existing but empty collection is not serialized.
	''' </summary>
	Protected Function ShouldSerializeLayouts() As Boolean
		Return Me.layoutsValue IsNot Nothing AndAlso Me.Layouts.Count > 0
	End Function

	''' <summary>
	''' Empties the collection but keeps the instance and its change handler, so later Layouts reads
	''' return the same object.
	''' </summary>
	Public Sub ResetLayouts()
		If Me.layoutsValue IsNot Nothing Then
			Me.layoutsValue.Clear()
		End If
	End Sub

#End Region

#Region "BeginInit and EndInit"

	''' <summary>
	''' Marks the control as initializing, then resets the layout when
	''' endInitDuringDesignModeRecieved is True. The field starts True, so the first BeginInit
	''' always resets; EndInit then sets it to the current DesignMode. At run time the next
	''' BeginInit therefore skips the reset; in design mode every BeginInit/EndInit pair resets
	''' again before the designer reloads the layout.
	''' </summary>
	Private Sub System_ComponentModel_ISupportInitialize_BeginInit() Implements ISupportInitialize.BeginInit
		Me.initializingValue = True

		If Me.endInitDuringDesignModeRecieved AndAlso Me.DisplayLayout IsNot Nothing Then
			Me.endInitDuringDesignModeRecieved = False

			' The previous suppression state is saved and restored rather than forced to False, so
			' a caller that already suppresses notifications keeps doing so after this block.
			Dim wasPreventingNotifications As Boolean = Me.preventPropChangeNotification
			Me.preventPropChangeNotification = True
			Try
				' Clear the loaded bands so that undoing changes does not move a
				' removed band back into the grid.
				Me.DisplayLayout.InternalClearLoadedBands()

				' Reset runs while notifications are suppressed, so the wiped layout raises no
				' property changes through OnPropertyChanged.
				Me.DisplayLayout.Reset()

				' Unregister from the calc manager so the bands can be registered
				' again when they are reloaded.
				'
				Me.UnRegisterFromCalcManager()
			Finally
				Me.preventPropChangeNotification = wasPreventingNotifications
			End Try
		End If

		' The derived-class hook runs after the optional reset, with Initializing already True.
		Me.OnBeginInit()
	End Sub

	''' <summary>
	''' Completes initialization: the layout finishes deserialization, each preset layout rebuilds
	''' its bands from the bands it loaded, a design-time data attach is scheduled, and only then is
	''' Initializing cleared. While Initializing is True, Set_ListManager returns at once and the
	''' CalcManager setter skips registration, so binding and calc registration wait for
	''' VerifyDataSourceAttached.
	''' </summary>
	Private Sub System_ComponentModel_ISupportInitialize_EndInit() Implements ISupportInitialize.EndInit
		' Outside design mode this becomes False, so later BeginInit calls no longer reset the
		' layout.
		Me.endInitDuringDesignModeRecieved = Me.DesignMode

		Me.DisplayLayout.OnDeserializationComplete()

		If Me.layoutsValue IsNot Nothing Then
			' Each preset layout is linked to this grid again now that deserialization has filled
			' the collection.
			Me.layoutsValue.InitGrid(Me)

			Dim i As Integer = 0
			Do While i < Me.layoutsValue.Count
				' Only preset layouts that loaded at least one band have their Bands collection
				' rebuilt from that loaded data.
				Dim bands_serializer As BandsSerializer = Me.layoutsValue(i).LoadedBandsInternal
				If bands_serializer IsNot Nothing AndAlso bands_serializer.Count > 0 Then
					Me.layoutsValue(i).Bands.InternalCopyFromBandsSerializer(bands_serializer, True, True)
				End If
				i += 1
			Loop
		End If

		' Acts only in design mode; at run time the data source is attached from OnCreateControl
		' instead.
		Me.HookDesignerHostLoaded()

		Me.initializingValue = False

		Me.OnEndInit()
	End Sub

	''' <summary>
	''' Chooses when the design-time data attach runs: after the open transaction closes, or else
	''' when the host finishes loading. If the host is neither in a transaction nor loading, nothing
	''' is hooked and the attach waits for OnCreateControl. A missing designer host also leaves it
	''' to OnCreateControl.
	''' </summary>
	Private Sub HookDesignerHostLoaded()
		' In design mode the data source is initialized once the designer
		' transaction closes or the designer host finishes loading.
		If Me.DesignMode Then
			Dim dh As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

			If dh Is Nothing Then
				Return
			End If

			If dh.InTransaction Then
				AddHandler dh.TransactionClosing, AddressOf Me.OnDesignerTransactionClosing
			ElseIf dh.Loading Then
				AddHandler dh.LoadComplete, AddressOf Me.OnDesignerHostLoadComplete
			End If
		End If
	End Sub

	''' <summary>
	''' One-shot handler: attaches the data source, then removes itself from the host so later
	''' transactions do not repeat the attach.
	''' </summary>
	Private Sub OnDesignerTransactionClosing(ByVal sender As Object, ByVal e As DesignerTransactionCloseEventArgs)
		Me.DesignTimeDataSourceInitialization()

		Dim dh As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

		If dh IsNot Nothing Then
			RemoveHandler dh.TransactionClosing, AddressOf Me.OnDesignerTransactionClosing
		End If
	End Sub

	''' <summary>
	''' Attaches the data source with property change notifications swallowed by OnPropertyChanged;
	''' the flag is set back to False afterwards, even if the attach throws.
	''' </summary>
	Private Sub DesignTimeDataSourceInitialization()
		Me.preventPropChangeNotification = True
		Try
			Me.VerifyDataSourceAttached()
		Finally
			Me.preventPropChangeNotification = False
		End Try
	End Sub

	''' <summary>
	''' One-shot handler for LoadComplete, mirroring OnDesignerTransactionClosing.
	''' </summary>
	Private Sub OnDesignerHostLoadComplete(ByVal sender As Object, ByVal e As EventArgs)
		Me.DesignTimeDataSourceInitialization()

		Dim dh As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

		If dh IsNot Nothing Then
			RemoveHandler dh.LoadComplete, AddressOf Me.OnDesignerHostLoadComplete
		End If
	End Sub

	''' <summary>
	''' Builds the bands once the control can bind. It needs a BindingContext, does nothing when
	''' re-entered or when called from inside Set_ListManager, and binds only if the root band has
	''' no binding manager yet. With a data source it goes through Set_ListManager; without one but
	''' with serialized bands it builds the bands from them without data. In every non-skipped case
	''' it then applies loaded bands, makes sure the bands know their layout, initializes the list
	''' manager and registers with the calc manager.
	''' </summary>
	Friend Sub VerifyDataSourceAttached()
		If Me.BindingContext Is Nothing Then
			Return
		End If

		If Me.in_VerifyDataSourceAttached Then
			Return
		End If
		Me.in_VerifyDataSourceAttached = True

		Try
			If Not Me.inSet_ListManager Then

				' Do not bother calling this if the bands are already built 
				' against the data source.
				'
				If Me.DisplayLayout.Bands.Count < 1 OrElse Me.DisplayLayout.Bands(0).BindingManager Is Nothing Then
					If Me.dataSourceValue IsNot Nothing Then
						Me.Set_ListManager(Me.dataSourceValue, Me.dataMemberValue)
					ElseIf Me.DisplayLayout IsNot Nothing AndAlso Me.DisplayLayout.LoadedBandsInternal IsNot Nothing AndAlso Me.DisplayLayout.LoadedBandsInternal.Count > 0 Then

						' With no data source, the bands are built from the serialized ones so
						' that their columns still exist, and any rows are discarded.
						Me.DisplayLayout.Bands.InternalCopyFromBandsSerializer(Me.DisplayLayout.LoadedBandsInternal, False)

						Me.DisplayLayout.DisposeRows()

						' Parent links are rebuilt after the copy, then every band with a parent
						' column has that column's cached chaptered flag set to True.
						Me.DisplayLayout.Bands.InitializeParentBandPointers(Me.DisplayLayout.Bands)

						Dim band As UltraGridBand
						For Each band In Me.DisplayLayout.Bands
							If band IsNot Nothing AndAlso band.ParentColumn IsNot Nothing Then
								band.ParentColumn.InternalSetCachedIsChaptered(True)
							End If
						Next
					End If
				End If

				' Initialize the layout from preset layouts.
				'
				Me.DisplayLayout.ApplyLoadedBands()

				' Make sure the bands collection is initialized with the layout.
				'
				If Me.DisplayLayout.Bands.Layout Is Nothing Then
					' The bands collection is linked to this layout only when it is not linked
					' yet.
					Me.DisplayLayout.Bands.InitLayout(Me.DisplayLayout)
				End If

				Me.DisplayLayout.Bands.InitializeListManager()

				' Register with the calc manager.
				'
				Me.RegisterWithCalcManager()
			End If
		Finally
			' Cleared in Finally so that an exception does not make every later call return early.
			Me.in_VerifyDataSourceAttached = False
		End Try
	End Sub

	''' <summary>
	''' True from BeginInit until near the end of EndInit; Set_ListManager and the CalcManager
	''' setter check it to postpone binding and registration.
	''' </summary>
	Friend ReadOnly Property Initializing() As Boolean
		Get
			Return Me.initializingValue
		End Get
	End Property

#End Region

#Region "Drawing"

	''' <summary>
	''' BackColor, ForeColor and BackgroundImage only pass through to the base and are hidden from
	''' the property grid, the editor and serialization; ISupportPresets still lists them as
	''' appearance preset properties.
	''' </summary>
	<EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
	Public Overrides Property BackColor() As Color
		Get
			Return MyBase.BackColor
		End Get
		Set(ByVal value As Color)
			MyBase.BackColor = value
		End Set
	End Property

	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
	Public Overrides Property ForeColor() As Color
		Get
			Return MyBase.ForeColor
		End Get
		Set(ByVal value As Color)
			MyBase.ForeColor = value
		End Set
	End Property

	<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
	Public Overrides Property BackgroundImage() As Image
		Get
			Return MyBase.BackgroundImage
		End Get
		Set(ByVal value As Image)
			MyBase.BackgroundImage = value
		End Set
	End Property

	''' <summary>
	''' Reports the protected drawingValue field, which only derived classes set.
	''' </summary>
	Friend ReadOnly Property Drawing() As Boolean
		Get
			Return Me.drawingValue
		End Get
	End Property

	''' <summary>
	''' True until a derived class calls ResetFirstDrawFlag; nothing in this class sets it back to
	''' True.
	''' </summary>
	Friend ReadOnly Property FirstDraw() As Boolean
		Get
			Return Me.firstDrawValue
		End Get
	End Property

	Protected Sub ResetFirstDrawFlag()
		Me.firstDrawValue = False
	End Sub

#End Region ' Drawing

#Region "Binding Context"

	''' <summary>
	''' Assigned only in Set_ListManager and cleared on Dispose; it is Nothing when there is no data
	''' source or no BindingContext.
	''' </summary>
	Friend ReadOnly Property BindingManager() As BindingManagerBase
		Get
			Return Me.bindingManagerValue
		End Get
	End Property

	''' <summary>
	''' Reacts only to Reset and to property-descriptor changes; every other change type returns at
	''' once, and any exception is swallowed. For a schema change on the root band's list, a root
	''' band that still has a non-chaptered bound column keeps its bands and returns without
	''' resetting the InitializeLayout flag. Example: 3 bound columns with 1 chaptered gives 2, so
	''' it returns; 1 bound and 1 chaptered gives 0, so it rebinds. Both change kinds then reach the
	''' final check, which rebinds when the layout has no bands or the root band uses another
	''' manager.
	''' </summary>
	Private Sub BindingListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
		If Me.BindingManager Is Nothing Then
			Return
		End If

		Try
			Select Case e.ListChangedType
				Case ListChangedType.Reset
					' Handled below.

				Case ListChangedType.PropertyDescriptorAdded, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorChanged
					' Applies only when this manager is the one the root band is bound to;
					' otherwise the schema change skips straight to the flag reset and the final
					' check.
					If Me.gridLayout IsNot Nothing AndAlso Me.gridLayout.Bands.Count > 0 AndAlso Me.BindingManager Is Me.gridLayout.Bands(0).BindingManager Then

						Dim rowsCol As ColumnsCollection = Me.gridLayout.Bands(0).Columns
						Dim nonChapteredCols As Integer = rowsCol.BoundColumnsCount - rowsCol.ChapteredColumnsCount

						If nonChapteredCols > 0 Then
							Return
						End If

						Me.Set_ListManager(Me.DataSource, Me.DataMember)
					End If

					' Reached for every schema change that did not return above, so
					' InitializeLayout can fire again for the new columns.
					Me.ResetInitializeLayoutFiredFlag()

				Case Else
					Return
			End Select

			' After a Reset, a root band already bound to this manager is left alone; a rebind
			' happens only when the bands are missing or bound to a different manager.
			If Me.gridLayout Is Nothing OrElse Me.gridLayout.Bands.Count <= 0 OrElse Me.BindingManager IsNot Me.gridLayout.Bands(0).BindingManager Then
				Me.Set_ListManager(Me.DataSource, Me.DataMember)
			End If

		Catch
		End Try
	End Sub

#End Region ' Binding Context

#Region "Active Scroll Regions"

	''' <summary>
	''' The getter falls back to the layout's first visible region when nothing is cached or the
	''' cached region is disposed. The setter accepts only regions owned by this grid's layout and
	''' throws ArgumentException for others; when the grid holds focus and has an active row, that
	''' row is invalidated in all regions so its look is redrawn for the new region.
	''' </summary>
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public Property ActiveColScrollRegion() As ColScrollRegion
		Get
			If Me.activeColScrollRegionValue Is Nothing OrElse Me.activeColScrollRegionValue.Disposed Then
				If Me.DisplayLayout IsNot Nothing AndAlso Me.DisplayLayout.ColScrollRegions IsNot Nothing Then
					Me.activeColScrollRegionValue = CType(Me.DisplayLayout.ColScrollRegions.FirstVisibleRegion, ColScrollRegion)
				Else
					Me.activeColScrollRegionValue = Nothing
				End If
			End If

			Return Me.activeColScrollRegionValue
		End Get

		Set(ByVal value As ColScrollRegion)
			If Me.activeColScrollRegionValue IsNot value Then
				If value.Layout IsNot Me.gridLayout Then
					Throw New ArgumentException(SR.GetString("LE_ArgumentException_293"))
				End If

				Me.activeColScrollRegionValue = value

				If Me.currentActiveRow IsNot Nothing AndAlso Me.ContainsFocus AndAlso Me.ActiveRow IsNot Nothing Then
					Me.ActiveRow.InvalidateItemAllRegions()
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Clears the cache so the next ActiveColScrollRegion read picks a region again.
	''' </summary>
	Friend Sub InternalResetActiveColScrollRegion()
		Me.activeColScrollRegionValue = Nothing
	End Sub

	''' <summary>
	''' Clears the cache so the next ActiveRowScrollRegion read picks a region again.
	''' </summary>
	Friend Sub InternalResetActiveRowScrollRegion()
		Me.activeRowScrollRegionValue = Nothing
	End Sub

	' This property is implemented on the UltraGrid; the base returns nothing.
	Protected Friend Overridable ReadOnly Property TooltipTool() As ToolTip
		Get
			Return Nothing
		End Get
	End Property

	' Called from the row scroll region to scroll the control.
	Friend Function InternalScrollControl(ByVal xAmount As Integer, ByVal yAmount As Integer, ByVal scrollRect As Rectangle, ByVal clipRect As Rectangle, ByRef updateRect As Rectangle, ByVal [erase] As Boolean, ByVal invalidate As Boolean, ByVal scrollChildren As Boolean, ByVal smoothScrollAmount As Short) As Integer
		' Passes the call straight to the protected ScrollControl and returns its result;
		' updateRect is passed by reference and receives what ScrollControl writes to it.
		Return Me.ScrollControl(xAmount, yAmount, scrollRect, clipRect, updateRect, [erase], invalidate, scrollChildren, smoothScrollAmount)
	End Function

	''' <summary>
	''' Same pattern as ActiveColScrollRegion: the getter falls back to the first visible row
	''' region, and the setter rejects regions from another layout and redraws the focused active
	''' row.
	''' </summary>
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
	Public Property ActiveRowScrollRegion() As RowScrollRegion
		Get
			If Me.activeRowScrollRegionValue Is Nothing OrElse Me.activeRowScrollRegionValue.Disposed Then
				If Me.DisplayLayout IsNot Nothing AndAlso Me.DisplayLayout.RowScrollRegions IsNot Nothing Then
					Me.activeRowScrollRegionValue = CType(Me.DisplayLayout.RowScrollRegions.FirstVisibleRegion, RowScrollRegion)
				Else
					Me.activeRowScrollRegionValue = Nothing
				End If
			End If

			Return Me.activeRowScrollRegionValue
		End Get

		Set(ByVal value As RowScrollRegion)
			If Me.activeRowScrollRegionValue IsNot value Then
				If value.Layout IsNot Me.gridLayout Then
					Throw New ArgumentException(SR.GetString("LE_ArgumentException_293"))
				End If

				Me.activeRowScrollRegionValue = value

				If Me.currentActiveRow IsNot Nothing AndAlso Me.ContainsFocus AndAlso Me.ActiveRow IsNot Nothing Then
					Me.ActiveRow.InvalidateItemAllRegions()
				End If
			End If
		End Set
	End Property

#End Region ' Active Scroll Regions

#Region "TempActiveRow (Delayed Activation)"

	''' <summary>
	''' Runs when the delayed-activation timer fires, one second after SetTempActiveRow started it.
	''' The timer is disabled first, so each start gives at most one tick. The grid delegates to
	''' EnsureTempActiveRowAssigned; other derived controls assign the pending row as ActiveRow
	''' directly, and that assignment clears TempActiveRow through SetActiveRow.
	''' </summary>
	Friend Sub PaintTimer_Tick(ByVal source As Object, ByVal e As EventArgs)
		' Exit early if the timer is still referenced after the layout was disposed.
		'
		If Me.DisplayLayout Is Nothing OrElse Me.DisplayLayout.Disposed Then
			Return
		End If

		' Disable the timer otherwise it can become leaky.
		'
		If Me.paintTimer IsNot Nothing Then
			Me.paintTimer.Enabled = False
		End If

		If TypeOf Me Is UltraGrid Then
			CType(Me, UltraGrid).EnsureTempActiveRowAssigned()

			Return
		End If

		If Me.TempActiveRow IsNot Nothing AndAlso Me.ActiveRow IsNot Me.TempActiveRow Then
			Me.ActiveRow = Me.TempActiveRow
		End If
	End Sub ' PaintTimer_Tick

	''' <summary>
	''' The setter always asks for the row to be scrolled into view once activated; use
	''' SetTempActiveRow to pass False.
	''' </summary>
	Friend Property TempActiveRow() As UltraGridRow
		Get
			Return Me.tempActiveRowValue
		End Get
		Set(ByVal value As UltraGridRow)
			Me.SetTempActiveRow(value, True)
		End Set
	End Property

	''' <summary>
	''' Records a row to activate later and restarts the one-second timer. The timer is created only
	''' when the first non-null row arrives. Example: assigning row A, then row B half a second
	''' later stops and restarts the timer, so B becomes active one second after its own assignment
	''' and A never does; assigning Nothing stops the timer without restarting it.
	''' </summary>
	Friend Sub SetTempActiveRow(ByVal newTempActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean)
		' The scroll flag is updated even when the same row is assigned again, and it is always
		' False for Nothing.
		Me.tempActiveRow_ScrollIntoView = If(newTempActiveRow Is Nothing, False, scrollIntoView)

		If Me.tempActiveRowValue IsNot newTempActiveRow Then
			Me.tempActiveRowValue = newTempActiveRow

			' While row synchronization is suspended, the pending row is stored but the timer is
			' neither created, stopped nor restarted.
			If Me.RowSynchronizationSuspended Then
				Return
			End If

			If Me.paintTimer Is Nothing AndAlso Me.tempActiveRowValue IsNot Nothing Then
				Me.paintTimer = Utilities.CreateTimer()

				AddHandler Me.paintTimer.Tick, AddressOf Me.PaintTimer_Tick
			End If

			If Me.paintTimer IsNot Nothing Then
				Me.paintTimer.Stop()
				If Me.tempActiveRowValue IsNot Nothing Then
					Me.paintTimer.Interval = 1000
					Me.paintTimer.Start()
				End If
			End If
		End If
	End Sub

#End Region ' TempActiveRow (Delayed Activation)

#Region "ActiveRow"

	''' <summary>
	''' Clears the active row while keeping a pending row that is still valid. The field is blanked
	''' first, so the TempActiveRow = Nothing inside ClearActiveRow sees no change and leaves the
	''' timer running; restoring the field afterwards lets the pending activation go ahead when the
	''' timer fires.
	''' </summary>
	Friend Sub ActiveRowInvalidHelper()
		Dim oldTempActiveRow As UltraGridRow = Me.TempActiveRow

		Dim holdTempActiveRow As Boolean = oldTempActiveRow IsNot Nothing AndAlso oldTempActiveRow.IsStillValid

		If holdTempActiveRow Then
			Me.tempActiveRowValue = Nothing
		End If

		Me.ClearActiveRow()

		' If the temp active row is still valid, restore it.
		' 
		If holdTempActiveRow Then
			Me.tempActiveRowValue = oldTempActiveRow
		End If
	End Sub

	''' <summary>
	''' Both accessors first drop an active row that is no longer valid. Assigning a different row
	''' goes through SetActiveRow with scrolling into view; assigning the row that is already active
	''' only cancels any pending TempActiveRow.
	''' </summary>
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public Property ActiveRow() As UltraGridRow
		Get
			Me.VerifyActiveRowValid()

			Return Me.currentActiveRow
		End Get
		Set(ByVal value As UltraGridRow)
			Me.VerifyActiveRowValid()

			If Me.currentActiveRow IsNot value Then
				Me.SetActiveRow(value, True)
				Return
			End If

			Me.TempActiveRow = Nothing
		End Set
	End Property

	''' <summary>
	''' When the stored active row reports that it is no longer valid, an active grid cell still in
	''' edit mode is taken out of it first (errors swallowed), and then the row is cleared while a
	''' still-valid pending row is kept. in_getActiveRow stops a nested ActiveRow read from starting
	''' this cleanup again.
	''' </summary>
	Private Sub VerifyActiveRowValid()
		If Me.currentActiveRow IsNot Nothing AndAlso Not Me.in_getActiveRow AndAlso Not Me.currentActiveRow.IsStillValid Then

			Me.in_getActiveRow = True

			Try
				' Exit out of the cell edit mode first before clearing out the active row.
				'
				Dim grid As UltraGrid = TryCast(Me, UltraGrid)
				If grid IsNot Nothing AndAlso grid.ActiveCell IsNot Nothing AndAlso grid.ActiveCell.IsInEditMode Then
					grid.ActiveCell.ExitEditMode(True, True)
				End If
			Catch
			End Try

			Me.ActiveRowInvalidHelper()

			Me.in_getActiveRow = False
		End If
	End Sub

	''' <summary>
	''' An invalid row is treated as Nothing, which clears the active row. A template add-row whose
	''' resolved activation is Disabled is refused and nothing changes, not even the pending row.
	''' The derived class decides through OnActiveRowCleared whether the old row may be left; if it
	''' returns False the change is abandoned. Otherwise the pending row is cleared again, so one
	''' set during that call cannot later replace the new active row, and the derived class performs
	''' the change.
	''' </summary>
	Friend Sub SetActiveRow(ByVal row As UltraGridRow, ByVal scrollIntoView As Boolean)
		If row IsNot Nothing AndAlso Not row.IsStillValid Then
			row = Nothing
		End If

		If row IsNot Nothing AndAlso row.IsTemplateAddRow AndAlso Activation.Disabled = row.ActivationResolved Then
			Return
		End If

		Me.TempActiveRow = Nothing

		If Me.OnActiveRowCleared(True) Then
			Me.TempActiveRow = Nothing

			Me.OnActiveRowChange(row, scrollIntoView)

			' Only notify clients if the ActiveRow was actually set.
			If Me.ActiveRow Is row AndAlso Me.ContainsFocus Then
				Me.AccessibilityNotifyClientsInternal(System.Windows.Forms.AccessibleEvents.Focus, 0)
			End If
		End If
	End Sub

	''' <summary>
	''' Returns the stored row without the validity check, so reading it never exits edit mode or
	''' clears the row.
	''' </summary>
	Friend ReadOnly Property ActiveRowInternal() As UltraGridRow
		Get
			Return Me.currentActiveRow
		End Get
	End Property

#End Region

#Region "Events"

	''' <summary>
	''' These Fire hooks do nothing here; derived classes override them to raise the matching
	''' events.
	''' </summary>
	Protected Friend Overridable Sub FireAfterColPosChanged(ByVal e As AfterColPosChangedEventArgs)
	End Sub

	Protected Friend Overridable Sub FireAfterGroupPosChanged(ByVal e As AfterGroupPosChangedEventArgs)
	End Sub

	Protected Friend Overridable Sub FireAfterRowRegionScroll(ByVal e As RowScrollRegionEventArgs)
	End Sub

	Protected Friend Overridable Sub FireBeforeColRegionScroll(ByVal e As BeforeColRegionScrollEventArgs)
	End Sub

	Protected Friend Overridable Sub FireBeforeColPosChanged(ByVal e As BeforeColPosChangedEventArgs)
	End Sub

	Protected Friend Overridable Sub FireBeforeGroupPosChanged(ByVal e As BeforeGroupPosChangedEventArgs)
	End Sub

	Protected Friend Overridable Sub FireBeforeRowRegionScroll(ByVal e As BeforeRowRegionScrollEventArgs)
	End Sub

	''' <summary>
	''' True once FireInitializeLayout has run since the last reset of the flag.
	''' </summary>
	Friend ReadOnly Property InitializeLayoutFired() As Boolean
		Get
			Return Me.initializeLayoutFiredValue
		End Get
	End Property

	Friend Sub ResetInitializeLayoutFiredFlag()
		Me.initializeLayoutFiredValue = False
	End Sub

	''' <summary>
	''' Fires the InitializeLayout event
	''' </summary>
	''' <param name="e">An InitializeLayoutEventArgs object containing the parameters for the event</param>
	Protected Friend Overridable Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
		' Derived overrides are expected to call this base method so the fired flag gets set.
		Me.initializeLayoutFiredValue = True
	End Sub

#End Region

#Region "Printing"

	' The print layout is provided by the derived class.
	'
	Protected Friend Overridable ReadOnly Property PrintLayout() As UltraGridLayout
		Get
			Return Nothing
		End Get
	End Property

	' The implementation is in the UltraGrid class.
	'
	Protected Friend Overridable Property IsPrinting() As Boolean
		Get
			Return False
		End Get
		Set(ByVal value As Boolean)
		End Set
	End Property

	''' <summary>
	''' False in the base; derived classes override it when they can print.
	''' </summary>
	Protected Friend Overridable ReadOnly Property SupportsPrinting() As Boolean
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' The control that actually shows the grid; OnMouseWheel converts mouse coordinates to it and
	''' the accessibility object is built on it. The base returns this control itself.
	''' </summary>
	Protected Friend Overridable ReadOnly Property ControlForGridDisplay() As Control
		Get
			Return Me
		End Get
	End Property

#End Region ' Printing

#Region "Layout Notification"

	''' <summary>
	''' Invoked before focus is moved to the next control.
	''' </summary>
	''' <remarks>
	''' <p class="body">This is a template method for derived classes to implement as 
	''' may be required.</p>
	''' </remarks>
	Protected Friend Overridable Sub OnSelectingNextControl()
	End Sub

	''' <summary>
	''' All property change notifications are dropped while preventPropChangeNotification is set,
	''' including ones raised by the layout during resets and design-time data attach.
	''' </summary>
	Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Shared.PropertyChangedEventArgs)
		If Me.preventPropChangeNotification Then
			Return
		End If

		MyBase.OnPropertyChanged(e)
	End Sub

	''' <summary>
	''' Reports a sub-object change as a DisplayLayout change when it comes from the display layout,
	''' or as a Layouts change when it comes from the preset layouts collection; changes from any
	''' other source are ignored here.
	''' </summary>
	Protected Overridable Sub OnBasePropChanged(ByVal propChange As PropChangeInfo)
		' Forward the notifications of the display layout and the layouts.
		'
		If propChange.Source Is Me.DisplayLayout Then
			Me.NotifyPropChange(PropertyIds.DisplayLayout, propChange)
			Return
		End If

		If propChange.Source Is Me.layoutsValue Then
			Me.NotifyPropChange(PropertyIds.Layouts, propChange)
		End If
	End Sub

	''' <summary>
	''' The single callback subscribed to both the display layout and the layouts collection.
	''' </summary>
	Public Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
		Me.OnBasePropChanged(propChange)
	End Sub

#End Region ' Layout Notification

#Region "Windows API"

	''' <summary>
	''' Platform invoke declaration of the Win32 SendMessage function for use elsewhere in the
	''' assembly; Auto picks the ANSI or Unicode entry point for the platform.
	''' </summary>
	Friend Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As Integer, ByVal msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

#End Region ' Windows API

#Region "Grid Properties"

	Friend MustOverride Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs, ByVal checkInProgress As Boolean) As Boolean

	''' <summary>
	''' Convenience overload that passes False for checkInProgress.
	''' </summary>
	Friend Overridable Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs) As Boolean
		Return Me.FireCommonEvent(id, e, False)
	End Function

	''' <summary>
	''' This method should only be used internally
	''' Establishes the default HeaderClickAction for the 
	''' Grid.
	''' </summary>
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Friend MustOverride ReadOnly Property HeaderClickActionDefault() As HeaderClickAction

	''' <summary>
	''' The setter does nothing for the same list. Otherwise it stores the new list, makes the main
	''' element rebuild its child elements when the control is created and the element exists, and
	''' raises the ImageList property change.
	''' </summary>
	<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGridBase_P_ImageList")> _
	Public Property ImageList() As ImageList
		Get
			Return Me.imageListValue
		End Get
		Set(ByVal value As ImageList)
			If value IsNot Me.imageListValue Then
				Me.imageListValue = value

				If Me.Created AndAlso Me.gridLayout.UIElement IsNot Nothing Then
					Me.gridLayout.UIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(PropertyIds.ImageList)
			End If
		End Set
	End Property

	''' <summary>
	''' The image list is serialized only when one is assigned.
	''' </summary>
	Protected Function ShouldSerializeImageList() As Boolean
		Return Me.imageListValue IsNot Nothing
	End Function

	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResetImageList()
		' Clears the field directly rather than through the setter, so no child-element refresh or
		' ImageList change notification happens.
		Me.imageListValue = Nothing
	End Sub

	<LocalizedDescription("LD_UltraGridBase_P_DisplayLayout"), LocalizedCategory("LC_Layout"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
	Public ReadOnly Property DisplayLayout() As UltraGridLayout
		Get
			' Always the layout created in the constructor; Nothing only after Dispose.
			Return Me.gridLayout
		End Get
	End Property

	Protected Function ShouldSerializeDisplayLayout() As Boolean
		' Serialized when the layout reports non-default settings or asks to be serialized anyway.
		Return Me.gridLayout.ShouldSerialize() OrElse Me.gridLayout.ForceSerialization
	End Function

	Public Sub ResetDisplayLayout()
		Me.gridLayout.Reset()
	End Sub

#End Region ' Grid Properties

#Region "Implemented in UltraGrid/UltraCombo"

#Region "Override Property Changed"

	''' <summary>
	''' The cached caption height is cleared and the layout is told about the new font before the
	''' base raises FontChanged, so handlers of that event see the new metrics.
	''' </summary>
	Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
		' Make sure the caption height is recalculated.
		'
		Me.DisplayLayout.ClearCachedCaptionHeight()
		Me.DisplayLayout.OnBaseFontChanged()

		' Dirty the grid element so the grid is redrawn
		'
		Me.DisplayLayout.DirtyGridElement()

		MyBase.OnFontChanged(e)
	End Sub

	Protected Overrides Sub OnCreateControl()
		MyBase.OnCreateControl()

		' Binding waits until the control exists because VerifyDataSourceAttached needs a
		' BindingContext and returns early without one.
		Me.VerifyDataSourceAttached()
	End Sub

#End Region

#Region "Rows"

	''' <summary>
	''' The root rows of the display layout, or Nothing after Dispose.
	''' </summary>
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Rows() As RowsCollection
		Get
			If Me.DisplayLayout IsNot Nothing Then
				Return Me.DisplayLayout.Rows
			End If

			Return Nothing
		End Get
	End Property

#Region "RowsSetDataBound"

	''' <summary>
	''' Commits pending edits for every row that has changed data by traversing the rows with
	''' CommitRowCallback; an unmodified template add-row is skipped so it is not added to the data
	''' source. Does nothing when the layout or its bands are missing.
	''' </summary>
	Public Sub UpdateData()
		If Me.DisplayLayout Is Nothing Then
			Return
		End If

		Dim bands As BandsCollection = Me.DisplayLayout.Bands

		If bands Is Nothing Then
			Return
		End If

		Me.Rows.InternalTraverseRowsHelper(New CommitRowCallback(), True, True)
	End Sub

	''' <summary>
	''' Row callback used by UpdateData.
	''' </summary>
	Private Class CommitRowCallback
		Implements RowsCollection.IRowCallback

		Friend Sub New()
		End Sub

		''' <summary>
		''' Calls Update only for rows with changed data that are not unmodified template add-rows,
		''' and returns True for every row, including the ones it skips.
		''' </summary>
		Public Function ProcessRow(ByVal row As UltraGridRow) As Boolean Implements RowsCollection.IRowCallback.ProcessRow
			If row IsNot Nothing AndAlso row.DataChanged AndAlso Not row.IsUnModifiedAddRowFromTemplate Then
				row.Update()
			End If

			Return True
		End Function
	End Class

#End Region ' RowsSetDataBound

#End Region ' Rows

#Region "Handle Grid Get Set for DataSource and DataMember Properties"

	''' <summary>
	''' Stores Nothing as String.Empty, resets the InitializeLayout flag, rebinds and raises the
	''' DataMember change. Equality is tested on the stored string, so assigning Nothing when the
	''' member is already empty still rebinds, because "".Equals(Nothing) is False.
	''' </summary>
	<DefaultValue(""), LocalizedDescription("LD_UltraGridBase_P_DataMember"), LocalizedCategory("LC_Data"), Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), RefreshProperties(RefreshProperties.All)> _
	Public Property DataMember() As String
		Get
			Return Me.dataMemberValue
		End Get

		Set(ByVal value As String)
			If Me.dataMemberValue IsNot Nothing AndAlso Me.dataMemberValue.Equals(value) Then
				Return
			End If

			Me.dataMemberValue = If(value Is Nothing, String.Empty, value)

			Me.ResetInitializeLayoutFiredFlag()

			Me.Set_ListManager(Me.dataSourceValue, Me.dataMemberValue)

			Me.NotifyPropChange(PropertyIds.DataMember)
		End Set
	End Property

	''' <summary>
	''' Rebuilds the bands from the current data source and member even when neither changed, and
	''' lets InitializeLayout fire again.
	''' </summary>
	Public Sub DataBind()
		Me.ResetInitializeLayoutFiredFlag()
		Me.Set_ListManager(Me.dataSourceValue, Me.dataMemberValue)
	End Sub

	''' <summary>
	''' When the bound component is disposed, both properties are cleared through their setters; the
	''' DataSource setter also unhooks this handler from the disposed component.
	''' </summary>
	Private Sub DataSource_Disposed(ByVal sender As Object, ByVal e As EventArgs)
		Me.DataSource = Nothing
		Me.DataMember = Nothing
	End Sub

	''' <summary>
	''' The Disposed hook is moved from the old source to the new one before rebinding. The
	''' comparison uses Equals on the old value, so assigning Nothing when no source is set still
	''' runs the rebind and raises the DataSource change.
	''' </summary>
	<TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), LocalizedDescription("LD_UltraGridBase_P_DataSource"), DefaultValue(CType(Nothing, String)), LocalizedCategory("LC_Data"), RefreshProperties(RefreshProperties.All)> _
	Public Property DataSource() As Object
		Get
			Return Me.dataSourceValue
		End Get
		Set(ByVal value As Object)
			' Don't do anything if the new data source is the same as the old one.
			'
			If Me.dataSourceValue IsNot Nothing AndAlso Me.dataSourceValue.Equals(value) Then
				Return
			End If

			Me.UnhookDataSourceDisposed()
			Me.dataSourceValue = value
			Me.HookDataSourceDisposed()

			Me.ResetInitializeLayoutFiredFlag()

			Me.Set_ListManager(Me.dataSourceValue, Me.dataMemberValue)

			Me.NotifyPropChange(PropertyIds.DataSource)
		End Set
	End Property

	''' <summary>
	''' Only IComponent sources are watched for disposal.
	''' </summary>
	Private Sub HookDataSourceDisposed()
		If TypeOf Me.dataSourceValue Is IComponent Then
			AddHandler CType(Me.dataSourceValue, IComponent).Disposed, AddressOf Me.DataSource_Disposed
		End If
	End Sub

	Private Sub UnhookDataSourceDisposed()
		If Me.dataSourceValue IsNot Nothing AndAlso TypeOf Me.dataSourceValue Is IComponent Then
			RemoveHandler CType(Me.dataSourceValue, IComponent).Disposed, AddressOf Me.DataSource_Disposed
		End If
	End Sub

	Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
		' Hides new columns only when NewColumnLoadStyle is Hide.
		Me.SetDataBinding(dataSource, dataMember, NewColumnLoadStyle.Hide = Me.DisplayLayout.NewColumnLoadStyle)
	End Sub

	Private Function GetBandColumnString(ByVal band As UltraGridBand, ByVal column As UltraGridColumn) As String
		' Builds the lookup key for a column. A root-band column "Name" gives "//Name"; a column
		' "Id" in a child band keyed "Orders" gives "Orders/Id".
		Return If(band.ParentBand IsNot Nothing, band.Key, "/") & "/" & column.Key
	End Function

	Private Function GetBandString(ByVal band As UltraGridBand) As String
		' Root bands map to "/" and child bands to their key, so two child bands with the same key
		' share one entry.
		If band.ParentBand Is Nothing Then
			Return "/"
		End If

		Return band.Key
	End Function

	Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String, ByVal hideNewColumns As Boolean)
		' Hides new bands only when NewBandLoadStyle is Hide.
		Me.SetDataBinding(dataSource, dataMember, hideNewColumns, NewBandLoadStyle.Hide = Me.DisplayLayout.NewBandLoadStyle)
	End Sub

	''' <summary>
	''' While the binding runs, the layout's column and band load style overrides are forced to Show
	''' and then set back to Nothing in Finally, even on failure, so hiding is driven by the two
	''' parameters passed in.
	''' </summary>
	Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String, ByVal hideNewColumns As Boolean, ByVal hideNewBands As Boolean)
		' The NewColumnLoadStyle and NewBandLoadStyle properties are ignored while
		' this method runs; the visibility of new columns and bands is controlled by
		' the parameters passed in.
		Me.DisplayLayout.newColumnLoadStyleOverride = NewColumnLoadStyle.Show
		Me.DisplayLayout.newBandLoadStyleOverride = NewBandLoadStyle.Show
		Try
			Me.SetDataBindingHelper(dataSource, dataMember, hideNewColumns, hideNewBands)
		Finally
			Me.DisplayLayout.newColumnLoadStyleOverride = Nothing
			Me.DisplayLayout.newBandLoadStyleOverride = Nothing
		End Try
	End Sub

	''' <summary>
	''' Takes a snapshot of the current bands and column keys, rebinds, and hides what the snapshot
	''' lacks. Example: with root columns Id and Name remembered, binding to a source whose root
	''' also has Email finds a known column, so Email is hidden when hideNewColumns is True. A
	''' wholly new band Orders has no known column, so its columns stay visible unless
	''' NewColumnLoadStyle is Hide, and the band itself is hidden when hideNewBands is True.
	''' </summary>
	Private Sub SetDataBindingHelper(ByVal dataSource As Object, ByVal dataMember As String, ByVal hideNewColumns As Boolean, _
		ByVal hideNewBands As Boolean)

		' Keep the existing bands and columns in a hashtable and refer
		' to it later when we need to hide new bands and/or columns of
		' existing bands.
		'
		Dim existingBandsAndCols As Hashtable = Nothing
		Dim existingBands As Hashtable = Nothing

		If hideNewColumns OrElse hideNewBands Then
			If Me.gridLayout IsNot Nothing Then
				Dim bandsColl As BandsCollection = Me.gridLayout.Bands
				' When no bands are built yet, or the root band has no columns, the bands loaded
				' from serialization are used as the snapshot instead.
				If bandsColl Is Nothing OrElse bandsColl.Count <= 0 OrElse bandsColl(0).Columns.Count <= 0 Then
					bandsColl = Me.gridLayout.LoadedBandsInternal
				End If

				If bandsColl IsNot Nothing Then
					existingBandsAndCols = New Hashtable()
					existingBands = New Hashtable()

					Dim band As UltraGridBand
					For Each band In bandsColl
						existingBands(Me.GetBandString(band)) = band
						If band.Columns IsNot Nothing Then
							Dim col As UltraGridColumn
							For Each col In band.Columns
								' Columns with an empty key are left out of the snapshot, so after
								' rebinding they count as new.
								If col.Key.Length > 0 Then
									existingBandsAndCols(Me.GetBandColumnString(band, col)) = New Object()
								End If
							Next
						End If
					Next
				End If
			End If
		End If

		' The fields are written directly so there is only one Set_ListManager call and no
		' DataSource or DataMember change notification; a Nothing data member is stored as is.
		Me.UnhookDataSourceDisposed()
		Me.dataSourceValue = dataSource
		Me.dataMemberValue = dataMember
		Me.HookDataSourceDisposed()

		Me.ResetInitializeLayoutFiredFlag()

		Me.Set_ListManager(Me.dataSourceValue, Me.dataMemberValue)

		If hideNewColumns OrElse hideNewBands Then
			If existingBandsAndCols IsNot Nothing AndAlso Me.gridLayout IsNot Nothing AndAlso Me.gridLayout.Bands IsNot Nothing Then
				Dim band As UltraGridBand
				For Each band In Me.gridLayout.Bands
					If band.Columns IsNot Nothing Then
						' The loop stops at the first column that is in the snapshot; one match
						' marks the whole band as known.
						Dim colFound As Boolean = False
						Dim col As UltraGridColumn
						For Each col In band.Columns
							colFound = existingBandsAndCols.ContainsKey(Me.GetBandColumnString(band, col))
							If colFound Then
								Exit For
							End If
						Next

						If colFound OrElse NewColumnLoadStyle.Hide = Me.DisplayLayout.NewColumnLoadStyle Then
							Dim newCol As UltraGridColumn
							For Each newCol In band.Columns
								If hideNewColumns AndAlso Not existingBandsAndCols.ContainsKey(Me.GetBandColumnString(band, newCol)) Then
									newCol.Hidden = True
								End If
							Next
						End If

						If hideNewBands AndAlso existingBands IsNot Nothing AndAlso Not existingBands.ContainsKey(Me.GetBandString(band)) Then
							band.Hidden = True
						End If
					End If
				Next
			End If
		End If
	End Sub

	''' <summary>
	''' True while Set_ListManager is running.
	''' </summary>
	Friend ReadOnly Property InternalInSet_ListManager() As Boolean
		Get
			Return Me.inSet_ListManager
		End Get
	End Property

	Private Sub UnhookFromBindingManager(ByVal manager As BindingManagerBase)
		' The handler can only be removed when the manager is a CurrencyManager over an
		' IBindingList, matching the condition under which Set_ListManager adds it; for Nothing or
		' any other manager this does nothing.
		Dim cm As CurrencyManager = TryCast(manager, CurrencyManager)

		If cm IsNot Nothing AndAlso TypeOf cm.List Is IBindingList Then
			Dim l As IBindingList = CType(cm.List, IBindingList)

			If l IsNot Nothing Then
				RemoveHandler l.ListChanged, AddressOf Me.BindingListChanged
			End If
		End If
	End Sub

	''' <summary>
	''' Central rebinding step. In order it clears the grid's selection, commits pending edits to
	''' the old list, moves the ListChanged hook to the list of the new manager, then has the layout
	''' drop its main element, rebuild from the list manager, recompute visible columns and column
	''' region metrics, and finally calls OnListManagerSet. The manager is taken from the
	''' BindingContext using the current DataSource and DataMember properties.
	''' </summary>
	Private Sub Set_ListManager(ByVal newDataSource As Object, ByVal newDataMember As String)
		' Don't try to initialize the layout while the initialization of the
		' control is taking place.
		'
		If Me.Initializing Then
			' EndInit does not call this method; binding after initialization happens through
			' VerifyDataSourceAttached.
			Return
		End If

		' Calls made while a rebind is already running, including from OnListManagerSet overrides,
		' return without doing anything.
		If Me.inSet_ListManager Then
			Return
		End If
		Me.inSet_ListManager = True

		Try
			' Clear the selected rows and cells since the rows and columns
			' are about to be rebuilt.
			'
			Dim grid As UltraGrid = TryCast(Me, UltraGrid)
			If grid IsNot Nothing Then
				grid.Selected.Rows.Clear()
				grid.Selected.Cells.Clear()
			End If

			' Runs before the old list is unhooked, so edits in progress are committed to the list
			' they belong to.
			Me.UpdateListManager()

			' Remove handler from binding manager's ListChanged.
			'
			Me.UnhookFromBindingManager(Me.bindingManagerValue)

			' Without a BindingContext the manager stays Nothing; VerifyDataSourceAttached from
			' OnCreateControl binds again once the control exists.
			If Me.DataSource IsNot Nothing AndAlso Me.BindingContext IsNot Nothing Then
				Me.bindingManagerValue = Me.BindingContext(Me.DataSource, Me.DataMember)
			Else
				Me.bindingManagerValue = Nothing
			End If

			Dim currencyManager As CurrencyManager = TryCast(Me.bindingManagerValue, CurrencyManager)

			' Listen to the ListChanged event of the underlying list.
			'
			If currencyManager IsNot Nothing AndAlso TypeOf currencyManager.List Is IBindingList Then
				Dim list As IBindingList = CType(currencyManager.List, IBindingList)
				If list IsNot Nothing Then
					AddHandler list.ListChanged, AddressOf Me.BindingListChanged
				End If
			End If

			' After Dispose the binding manager is still swapped, but no layout work is done.
			If Me.DisplayLayout Is Nothing Then
				Return
			End If

			Me.gridLayout.ClearMainUIElement()

			Me.DisplayLayout.ListManagerUpdated()

			Me.gridLayout.UIElement.DirtyChildElements()

			' When datasource is set, need to recache the visible cols
			Me.gridLayout.SynchronizedColListsDirty = True

			Me.DisplayLayout.ColScrollRegions.DirtyMetrics()
			Me.DisplayLayout.ColScrollRegions.InitializeMetrics()

			' The derived-class hook runs while inSet_ListManager is still True.
			Me.OnListManagerSet()
		Finally
			Me.inSet_ListManager = False
		End Try
	End Sub

	Protected Overridable Sub OnListManagerSet()
	End Sub

	''' <summary>
	''' Finishes pending work before rebinding: an active cell in edit mode leaves it, an unmodified
	''' template add-row is cancelled so it is not committed, and the current edit of the old
	''' binding manager is ended. Any exception is swallowed so a failed commit does not stop the
	''' rebind.
	''' </summary>
	Private Sub UpdateListManager()
		Try
			Dim activeCell As UltraGridCell = If(Me.DisplayLayout IsNot Nothing, Me.DisplayLayout.ActiveCell, Nothing)

			If activeCell IsNot Nothing AndAlso activeCell.IsInEditMode Then
				activeCell.ExitEditMode(False, True)
			End If

			' Cancel an unmodified template add-row.
			'
			Dim activeRow As UltraGridRow = If(Me.DisplayLayout IsNot Nothing, Me.DisplayLayout.ActiveRow, Nothing)
			If activeRow IsNot Nothing AndAlso activeRow.IsUnModifiedAddRowFromTemplate Then
				activeRow.CancelUpdate()
			End If

			If Me.bindingManagerValue IsNot Nothing Then
				Me.bindingManagerValue.EndCurrentEdit()
			End If
		Catch
		End Try
	End Sub

	''' <summary>
	''' A size of 0 by 0 is returned when no image list is assigned.
	''' </summary>
	Friend Function GetSizeOfImages() As Size
		If Me.ImageList IsNot Nothing Then
			Return Me.ImageList.ImageSize
		End If

		Dim s As New Size(0, 0)

		Return s
	End Function

	''' <summary>
	''' Returns Nothing for an empty rows collection; otherwise the row at index 0 or at Count - 1,
	''' so with five rows the last row is Rows(4).
	''' </summary>
	Friend Function GetFirstLastRowHelper(ByVal first As Boolean) As UltraGridRow
		If Me.Rows.Count = 0 Then
			Return Nothing
		End If

		If first Then
			Return Me.Rows(0)
		End If

		Return Me.Rows(Me.Rows.Count - 1)
	End Function

	''' <summary>
	''' Only First and Last are supported; any other ChildRow value throws ArgumentException.
	''' </summary>
	Public Function GetRow(ByVal child As ChildRow) As UltraGridRow

		Dim row As UltraGridRow

		Select Case child
			Case ChildRow.First
				row = Me.GetFirstLastRowHelper(True)

			Case ChildRow.Last
				row = Me.GetFirstLastRowHelper(False)

			Case Else
				Throw New ArgumentException(SR.GetString("LE_ArgumentException_294"))
		End Select

		Return row
	End Function

#End Region

#End Region

#Region "SuppressActiveRowChange"

	''' <summary>
	''' Clears the pending row first, which stops the timer through SetTempActiveRow, then the
	''' stored active row; no events are raised here.
	''' </summary>
	Protected Friend Overridable Sub ClearActiveRow()
		Me.TempActiveRow = Nothing
		Me.currentActiveRow = Nothing
	End Sub

#End Region ' SuppressActiveRowChange

#Region "GetActiveColScrollRegion"

	''' <summary>
	''' A cached region is returned as is, even if disposed, but when initializeMetrics is True the
	''' layout's column region metrics are still initialized first. With nothing cached it takes the
	''' collection's DefaultActiveRegion, unlike the property getter, which uses FirstVisibleRegion.
	''' Returns Nothing when the layout is gone or there are no regions.
	''' </summary>
	Public Function GetActiveColScrollRegion(ByVal initializeMetrics As Boolean) As ColScrollRegion
		If Me.activeColScrollRegionValue IsNot Nothing Then
			If initializeMetrics Then
				Me.gridLayout.GetColScrollRegions(initializeMetrics)
			End If
			Return Me.activeColScrollRegionValue
		End If

		If Me.gridLayout Is Nothing Then
			Return Nothing
		End If

		Dim colScrollRegions As ColScrollRegionsCollection = Me.gridLayout.GetColScrollRegions(initializeMetrics)

		If colScrollRegions Is Nothing Then
			Return Nothing
		End If

		' There should always be at least one region.
		'
		If colScrollRegions.Count < 1 Then
			Return Nothing
		End If

		Me.activeColScrollRegionValue = colScrollRegions.DefaultActiveRegion

		Return Me.activeColScrollRegionValue
	End Function

#End Region ' GetActiveColScrollRegion

#Region "IGridDesignInfo interface implementation"

	''' <summary>
	''' Reports design mode when it is forced through IGridDesignInfo or when the control's site
	''' reports it; BeginInit, EndInit and HookDesignerHostLoaded use this version.
	''' </summary>
	Friend Shadows ReadOnly Property DesignMode() As Boolean
		Get
			If CType(Me, IGridDesignInfo).DesignMode Then
				Return True
			End If

			Return MyBase.DesignMode
		End Get
	End Property

	''' <summary>
	''' Decides whether Tab and Shift+Tab leave the control. The grid forwards them when
	''' TabNavigation is NextControlOnLastCell and the active cell is the last visible cell (Tab) or
	''' the first (Shift+Tab); it forwards them always when TabNavigation is NextControl, and the
	''' combo always forwards them. Forwarding ends cell editing, then moves focus to the next or
	''' previous control. Every other key goes to the base OnKeyDown.
	''' </summary>
	Friend Sub OnKeyDownForwarded(ByVal e As KeyEventArgs)
		Dim forwarding As Boolean = False

		If Me.DisplayLayout Is Nothing Then
			MyBase.OnKeyDown(e)
			Return
		End If

		Dim grid As UltraGrid = TryCast(Me, UltraGrid)

		' KeyData must be exactly Tab or Shift+Tab, so Ctrl+Tab and other combinations are not
		' forwarded.
		If Keys.Tab = e.KeyData OrElse (Keys.Shift Or Keys.Tab) = e.KeyData Then
			If grid IsNot Nothing AndAlso Me.DisplayLayout.TabNavigation = TabNavigation.NextControlOnLastCell Then
				forwarding = If(e.Modifiers = Keys.Shift, grid.IsActiveCellFirstVisibleCell(), grid.IsActiveCellLastVisibleCell())
			End If
		End If

		If forwarding OrElse ((Keys.Tab = e.KeyData OrElse (Keys.Shift Or Keys.Tab) = e.KeyData) AndAlso (Me.DisplayLayout.TabNavigation = TabNavigation.NextControl OrElse TypeOf Me Is UltraCombo)) Then
			' Deactivate the active cell if we are going to forward this event.
			'
			If Me.DisplayLayout.ActiveCell IsNot Nothing Then
				Me.DisplayLayout.ActiveCell.ExitEditMode()
			End If

			Try
				Dim parentControl As Control = MyBase.Parent
				' Walks up to the nearest UserControl ancestor; it ends as Nothing when there is
				' none.
				Do While parentControl IsNot Nothing AndAlso Not TypeOf parentControl Is UserControl
					parentControl = parentControl.Parent
				Loop

				If Keys.Tab = e.KeyData OrElse (Keys.Shift Or Keys.Tab) = e.KeyData Then
					' When called from ProcessDialogKey(Tab) the selection does not
					' propagate up to the user control, so give the combo the focus
					' first and let the dialog key processing move to the next control.
					If TypeOf Me Is UltraCombo AndAlso TypeOf parentControl Is UserControl Then
						Dim combo As UltraCombo = DirectCast(Me, UltraCombo)

						' The combo's flag is set while the combo takes focus and restored to its
						' previous value in Finally.
						Dim currentValue As Boolean = combo.dontGiveFocusToTextBox

						combo.dontGiveFocusToTextBox = True
						Try
							combo.Focus()
						Finally
							combo.dontGiveFocusToTextBox = currentValue
						End Try

						Me.ProcessDialogKey(e.KeyData)
						Me.OnSelectingNextControl()
						Return
					End If
				End If

				' Not e.Shift moves forward on Tab and backward on Shift+Tab; any exception while
				' moving focus is swallowed.
				Me.OnSelectingNextControl()
				MyBase.SetFocusToNextControl(Not e.Shift)

			Catch
			End Try
		Else
			MyBase.OnKeyDown(e)
		End If
	End Sub

	Friend Sub OnKeyPressForwarded(ByVal e As KeyPressEventArgs)
		MyBase.OnKeyPress(e)
	End Sub

	Friend Sub OnKeyUpForwarded(ByVal e As KeyEventArgs)
		MyBase.OnKeyUp(e)
	End Sub

	''' <summary>
	''' After the base handler runs, the wheel goes to the first target that applies: the active
	''' cell's dropped-down list (or, for a filter cell, its dropped-down operator list), which
	''' scrolls one line per event; the grid's swap dropdown, then its filter dropdown; the card
	''' area under the mouse; and finally the row scroll region under the mouse or the active one. A
	''' negative Delta scrolls down and any other value scrolls up.
	''' </summary>
	Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
		MyBase.OnMouseWheel(e)

		Try
			Dim c As Control = Me.ControlForGridDisplay
			Dim p As New Point(e.X, e.Y)
			' The event coordinates are relative to this control, so they are converted through
			' screen coordinates when another control shows the grid.
			If c IsNot Me AndAlso c IsNot Nothing AndAlso Not c.IsDisposed AndAlso Not Me.IsDisposed Then
				' e.X and e.Y are in client coordinates of this control, so convert
				' them to the client coordinates of the display control.
				'
				p = Me.PointToScreen(p)
				p = c.PointToClient(p)
			End If

			Dim elem As UIElement = Me.DisplayLayout.UIElement.ElementFromPoint(p)

			' If the active cell is in edit mode and its value list is dropped
			' down, forward the mouse wheel to that.
			'
			Dim activeCell As UltraGridCell = Me.DisplayLayout.ActiveCell
			Dim activeValueList As IValueList = If(activeCell IsNot Nothing, activeCell.ValueListResolved, Nothing)

			Dim filterOperator As IValueList

			' A filter cell in edit mode whose own list is not dropped down may have its operator
			' list open; that list is used when the operator is not hidden.
			If TypeOf activeCell Is UltraGridFilterCell AndAlso activeCell.IsInEditMode Then
				If activeValueList Is Nothing OrElse Not activeValueList.IsDroppedDown Then

					' Check the filter operator value list as well.
					'
					If FilterOperatorLocation.Hidden <> activeCell.Column.FilterOperatorLocationResolved Then
						filterOperator = activeCell.Column.FilterOperatorEditorOwnerInfo.GetValueList(activeCell)

						If filterOperator IsNot Nothing AndAlso filterOperator.IsDroppedDown Then
							activeValueList = filterOperator
						End If
					End If
				End If
			End If

			If activeValueList IsNot Nothing AndAlso activeValueList.IsDroppedDown Then
				Dim activeDD As UltraDropDownBase = TryCast(activeValueList, UltraDropDownBase)

				' Only an UltraDropDownBase list with a visible, enabled scroll bar is scrolled;
				' any other dropped-down list takes the wheel without scrolling.
				If activeDD IsNot Nothing AndAlso activeDD.ActiveRowScrollRegion.ScrollBarInfo.Visible AndAlso activeDD.ActiveRowScrollRegion.ScrollBarInfo.EnabledResolved Then
					If e.Delta < 0 Then
						activeDD.ActiveRowScrollRegion.Scroll(RowScrollAction.LineDown)
					Else
						activeDD.ActiveRowScrollRegion.Scroll(RowScrollAction.LineUp)
					End If
				End If
			Else
				' Forward the event to the dropdowns if they are dropped down.
				'
				If TypeOf Me.DisplayLayout.Grid Is UltraGrid Then
					Dim tmpGrid As UltraGrid = TryCast(Me.DisplayLayout.Grid, UltraGrid)
					If tmpGrid.HasSwapDropDown AndAlso CType(tmpGrid.SwapDropDown, IValueList).IsDroppedDown Then
						tmpGrid.SwapDropDown.ProcessOnMouseWheel(e)
						Return
					End If

					If tmpGrid.HasFilterDropDown AndAlso CType(tmpGrid.FilterDropDown, IValueList).IsDroppedDown Then
						tmpGrid.FilterDropDown.ProcessOnMouseWheel(e)
						Return
					End If
				End If

				' Give the card area element under the mouse a chance to process the
				' mouse wheel event.
				'
				If elem IsNot Nothing Then
					Dim cardAreaUI As CardAreaUIElement = TryCast(elem.GetAncestor(GetType(CardAreaUIElement)), CardAreaUIElement)

					If cardAreaUI IsNot Nothing Then
						' The card area handles the wheel only when the point lies within its
						' rectangle and its handler returns True.
						If cardAreaUI.Rect.Contains(p) AndAlso cardAreaUI.OnMouseWheel(e) Then
							Return
						End If
					End If
				End If

				' Scroll the row scroll region that's under the mouse.
				'
				Dim rowScrollRegion As RowScrollRegion = Nothing
				If elem IsNot Nothing Then
					rowScrollRegion = TryCast(elem.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
				End If

				If rowScrollRegion Is Nothing Then
					rowScrollRegion = Me.ActiveRowScrollRegion
				End If

				If rowScrollRegion Is Nothing Then
					Return
				End If

				If rowScrollRegion.ScrollBarInfo.Visible AndAlso rowScrollRegion.ScrollBarInfo.EnabledResolved Then
					' The mouse wheel scroll lines could be zero or negative, so
					' ensure it's at least 1.
					'
					Dim numScrollLines As Integer = Math.Max(1, SystemInformation.MouseWheelScrollLines)

					' For scrolls of more than one line the region's dontUpdateInOnScroll flag is
					' set True, and it is put back to its previous value in Finally. Example: with
					' 3 wheel scroll lines and a negative Delta, three LineDown scrolls run per
					' event, whatever the size of Delta.
					Dim origDontUpdateInOnScroll As Boolean = rowScrollRegion.dontUpdateInOnScroll
					If numScrollLines > 1 Then
						rowScrollRegion.dontUpdateInOnScroll = True
					End If
					Try
						Dim i As Integer = 0
						Do While i < numScrollLines
							If e.Delta < 0 Then
								rowScrollRegion.Scroll(RowScrollAction.LineDown)
							Else
								rowScrollRegion.Scroll(RowScrollAction.LineUp)
							End If
							i += 1
						Loop
					Finally
						rowScrollRegion.dontUpdateInOnScroll = origDontUpdateInOnScroll
					End Try
				End If
			End If
		Finally
		End Try
	End Sub

	''' <summary>
	''' The main element gets its caption text from Text through IUIElementTextProvider.GetText, so
	''' a text change must redraw it.
	''' </summary>
	Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
		' Dirty the grid element so the grid is redrawn
		'
		Me.DisplayLayout.DirtyGridElement()

		MyBase.OnTextChanged(e)
	End Sub

	''' <summary>
	''' Reports True for points over band or column headers, column and row split boxes, splitter
	''' bars and their intersection, expansion indicators, group-by buttons and their expansion
	''' indicators, and swap buttons; every other point defers to the base implementation.
	''' </summary>
	Protected Overrides Function IsPointDesignTimeActive(ByVal pt As Point) As Boolean
		Dim element As UIElement = Me.DisplayLayout.UIElement.ElementFromPoint(pt)

		If element IsNot Nothing Then
			If element.GetAncestor(GetType(BandHeadersUIElement)) IsNot Nothing Then
				Return True
			ElseIf element.GetAncestor(GetType(HeaderUIElement)) IsNot Nothing Then
				Return True
			ElseIf TypeOf element Is ColSplitBoxUIElement Then
				Return True
			ElseIf TypeOf element Is ColSplitterBarUIElement Then
				Return True
			ElseIf TypeOf element Is ExpansionIndicatorUIElement Then
				Return True
			ElseIf element.GetAncestor(GetType(GroupByButtonUIElement)) IsNot Nothing Then
				Return True
			ElseIf TypeOf element Is GroupByRowExpansionIndicatorUIElement Then
				Return True
			ElseIf TypeOf element Is RowSplitBoxUIElement Then
				Return True
			ElseIf TypeOf element Is RowSplitterBarUIElement Then
				Return True
			ElseIf TypeOf element Is SplitterIntersectionUIElement Then
				Return True
			ElseIf TypeOf element Is SwapButtonUIElement Then
				Return True
			End If
		End If

		Return MyBase.IsPointDesignTimeActive(pt)
	End Function

	Friend ReadOnly Property DesignerHost() As IDesignerHost
		Get
			' Nothing when the control is not sited or its site provides no designer host.
			Return TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
		End Get
	End Property

	' Characters typed while the Alt key is down are not treated as input characters.
	'
	Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
		' Any character typed while Alt is held is not treated as input; all others are.
		If (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
			Return False
		End If

		Return True
	End Function

	' Make sure the grid gets redrawn as its look can change when the
	' control becomes disabled.
	Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
		' The cell child-element cache version is bumped so cells build their elements again for
		' the new enabled state.
		MyBase.OnEnabledChanged(e)

		If Me.gridLayout IsNot Nothing Then
			Me.gridLayout.BumpCellChildElementsCacheVersion()
			Me.gridLayout.DirtyGridElement()
		End If
	End Sub

	''' <summary>
	''' Runs at the end of BeginInit, after the optional layout reset.
	''' </summary>
	Protected Overridable Sub OnBeginInit()
	End Sub

	''' <summary>
	''' Runs at the end of EndInit, after Initializing has become False.
	''' </summary>
	Protected Overridable Sub OnEndInit()
	End Sub

#End Region ' IGridDesignInfo interface implementation

#Region "IGridDesignInfo Methods"

	Private Function IGridDesignInfo_GetCellAreaGridBagLayoutManager(ByVal band As UltraGridBand) As GridBagLayoutManager Implements IGridDesignInfo.GetCellAreaGridBagLayoutManager
		' TryCast yields Nothing when the band's manager is not a GridBagLayoutManager; the header
		' and summary variants below follow the same rule.
		Return TryCast(band.RowLayoutManager, GridBagLayoutManager)
	End Function

	Private Function IGridDesignInfo_GetHeaderAreaGridBagLayoutManager(ByVal band As UltraGridBand) As GridBagLayoutManager Implements IGridDesignInfo.GetHeaderAreaGridBagLayoutManager
		Return TryCast(band.HeaderLayoutManager, GridBagLayoutManager)
	End Function

	Private Function IGridDesignInfo_GetSummaryAreaGridBagLayoutManager(ByVal band As UltraGridBand) As GridBagLayoutManager Implements IGridDesignInfo.GetSummaryAreaGridBagLayoutManager
		Return TryCast(band.SummaryLayoutManager, GridBagLayoutManager)
	End Function

	Private Sub IGridDesignInfo_EnsureColScrollRegionMetricsInitialized() Implements IGridDesignInfo.EnsureColScrollRegionMetricsInitialized
		' Make sure the col scroll region metrics get initialized because in design
		' mode the events don't get fired.
		'
		If Me.gridLayout IsNot Nothing AndAlso Not Me.gridLayout.Disposed AndAlso Me.gridLayout.ColScrollRegionsAllocated Then
			' Checks ColScrollRegionsAllocated first, so this call never creates the regions
			' collection.
			Me.gridLayout.ColScrollRegions.InitializeMetrics()
		End If
	End Sub

	''' <summary>
	''' Unbinds the grid and resets its layout, then sets the data source and member fields without
	''' notifications only for the duration of the layout's extraction, so the layout can read them.
	''' They are cleared in Finally, leaving the grid unbound afterwards even when extraction
	''' throws.
	''' </summary>
	Private Sub IGridDesignInfo_ExtractDataStructure(ByVal dataSource As Object, ByVal dataMember As String) Implements IGridDesignInfo.ExtractDataStructure
		' Clear out the grid.
		'
		Me.SetDataBinding(Nothing, Nothing)

		Me.DisplayLayout.Reset()

		' Set the dataSource and dataMember members without notify prop change
		'
		Me.dataSourceValue = dataSource
		Me.dataMemberValue = dataMember

		Try
			Me.DisplayLayout.ExtractDataStructure(dataSource, dataMember)
		Finally
			Me.dataSourceValue = Nothing
			Me.dataMemberValue = Nothing
		End Try
	End Sub

	''' <summary>
	''' Backs the DesignMode override of this class; setting it True makes DesignMode report True.
	''' </summary>
	Private Property IGridDesignInfo_DesignMode() As Boolean Implements IGridDesignInfo.DesignMode
		Get
			Return Me.forceDesignMode
		End Get
		Set(ByVal value As Boolean)
			Me.forceDesignMode = value
		End Set
	End Property

#End Region

#Region "ICodeDomSerializable (Designer serializer)"

	''' <summary>
	''' Lets other classes know whether the designer is currently serializing this control.
	''' </summary>
	Friend ReadOnly Property IsSerializing() As Boolean
		Get
			Return Me.isSerializingValue
		End Get
	End Property

	Private Sub ICodeDomSerializable_BeforeSerialize(ByVal serializationInfo As CodeDomSerializationInfo) Implements ICodeDomSerializable.BeforeSerialize
		Me.isSerializingValue = True
	End Sub

	Private Sub ICodeDomSerializable_AfterSerialize(ByVal serializationInfo As CodeDomSerializationInfo) Implements ICodeDomSerializable.AfterSerialize
		Me.isSerializingValue = False
	End Sub

	Private Sub ICodeDomSerializable_AfterDeserialize(ByVal manager As IDesignerSerializationManager) Implements ICodeDomSerializable.AfterDeserialize
	End Sub

#End Region

	''' <summary>
	''' Suspends the internal management of Selected objects as well as other internal events involved 
	''' in row reorganization.
	''' </summary>
	''' <remarks>
	''' <p class="body">Always invoke this method in conjunction with the 'ResumeRowSynchronization' method.</p>
	''' </remarks>
	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub SuspendRowSynchronization()
		' A plain flag, not a counter: two Suspend calls are undone by one Resume. While set,
		' SetTempActiveRow records a pending row without starting the timer.
		Me.rowSynchronizationSuspendedValue = True
	End Sub

	''' <summary>
	''' Resumes the internal management of Selected objects as well as other internal events involved 
	''' in row reorganization.
	''' </summary>
	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResumeRowSynchronization()
		' Only clears the flag; a pending row recorded while suspended does not start the timer
		' until TempActiveRow changes again.
		Me.rowSynchronizationSuspendedValue = False
	End Sub

	Friend ReadOnly Property RowSynchronizationSuspended() As Boolean
		Get
			Return Me.rowSynchronizationSuspendedValue
		End Get
	End Property

	''' <summary>
	''' Suspends the updating of summary entries.
	''' </summary>
	''' <remarks>
	''' <p class="body">Always invoke this method in conjunction with the 'ResumeSummaryUpdates' method.</p>
	''' </remarks>
	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub SuspendSummaryUpdates()
		' A plain flag like row synchronization; one ResumeSummaryUpdates call ends any number of
		' Suspend calls.
		Me.summaryUpdatesSuspendedValue = True
	End Sub

	Friend ReadOnly Property SummaryUpdatesSuspended() As Boolean
		Get
			Return Me.summaryUpdatesSuspendedValue
		End Get
	End Property

	''' <summary>
	''' Resumes the updating of summary entries.
	''' </summary>
	<EditorBrowsable(EditorBrowsableState.Advanced)> _
	Public Sub ResumeSummaryUpdates(ByVal recalculateSummaries As Boolean)
		' Does nothing when updates are not suspended, so ResumeSummaryUpdates(True) without a
		' prior Suspend does not recalculate. Otherwise it clears the flag and, when asked, bumps
		' the summaries version so summaries are computed again.
		If Me.summaryUpdatesSuspendedValue Then
			Me.summaryUpdatesSuspendedValue = False
			If recalculateSummaries AndAlso Me.gridLayout IsNot Nothing Then
				Me.gridLayout.BumpSummariesVersion()
			End If
		End If
	End Sub

#Region "FilterRow Event"

	''' <summary>
	''' Occurs when a Filter Row has been populated and prior to it being displayed.
	''' </summary>
	<LocalizedDescription("LD_UltraGrid_E_FilterRow")> _
	Public Custom Event FilterRow As FilterRowEventHandler
		AddHandler(ByVal value As FilterRowEventHandler)
			' Handlers are kept in the control's Events list under a shared key object, so no
			' per-instance delegate field is needed. The RaiseEvent block passes on the caller's
			' sender, while OnFilterRow always passes Me.
			Me.Events.AddHandler(EVENT_FILTERROW, value)
		End AddHandler
		RemoveHandler(ByVal value As FilterRowEventHandler)
			Me.Events.RemoveHandler(EVENT_FILTERROW, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As FilterRowEventArgs)
			Dim eventHandler As FilterRowEventHandler = CType(Me.Events(EVENT_FILTERROW), FilterRowEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	Protected Overridable Sub OnFilterRow(ByVal e As FilterRowEventArgs)
		' The delegate is read from the Events list at call time; it is Nothing when no handler is
		' attached.
		Dim eventHandler As FilterRowEventHandler = CType(Me.Events(EVENT_FILTERROW), FilterRowEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

#End Region ' FilterRow Event

#Region "serialization"

	Friend Shadows Property DesignerChangeNotificationsDisabled() As Boolean
		Get
			' Exposes the base property to the rest of the assembly; both accessors go straight to
			' the base.
			Return MyBase.DesignerChangeNotificationsDisabled
		End Get
		Set(ByVal value As Boolean)
			MyBase.DesignerChangeNotificationsDisabled = value
		End Set
	End Property

#End Region 'serialization

#Region "Accessibility Object"

	Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
		' The control's own accessible object comes from the overload below, which builds an
		' UltraGridBaseAccessibleObject for Me.
		Return Me.CreateAccessibilityInstance(CObj(Me))
	End Function

	Protected Friend Overridable Overloads Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject
		' Picks the accessible object by the runtime type of relatedObject; checks run in order
		' and the first match wins. Header objects that are already accessibility wrappers return
		' their inner AccessibleObject, the add-new box and group-by box get a generic grouping
		' object with a localized name, and an object that matches no case yields Nothing.
		Dim accObject As AccessibleObject = Nothing

		If TypeOf relatedObject Is UltraGridCell Then
			accObject = (New UltraGridCell.CellAccessibleObject(TryCast(relatedObject, UltraGridCell))).AccessibleObject
		ElseIf TypeOf relatedObject Is UltraGridRow Then
			accObject = (New UltraGridRow.RowAccessibleObject(TryCast(relatedObject, UltraGridRow))).AccessibleObject
		ElseIf TypeOf relatedObject Is RowColRegionIntersectionUIElement Then
			accObject = (New RowColRegionIntersectionUIElement.RowColRegionAccessibleObject(TryCast(relatedObject, RowColRegionIntersectionUIElement))).AccessibleObject
		ElseIf TypeOf relatedObject Is ColumnHeader.ColumnHeaderAccessibleObject Then
			accObject = TryCast(relatedObject, ColumnHeader.ColumnHeaderAccessibleObject).AccessibleObject
		ElseIf TypeOf relatedObject Is GroupHeader.GroupHeaderAccessibleObject Then
			accObject = TryCast(relatedObject, GroupHeader.GroupHeaderAccessibleObject).AccessibleObject
		ElseIf TypeOf relatedObject Is BandHeader.BandHeaderAccessibleObject Then
			accObject = TryCast(relatedObject, BandHeader.BandHeaderAccessibleObject).AccessibleObject
		ElseIf TypeOf relatedObject Is HeadersCollection.HeadersAccessibleObject Then
			accObject = TryCast(relatedObject, HeadersCollection.HeadersAccessibleObject).AccessibleObject
		ElseIf relatedObject Is Me Then
			accObject = New UltraGridBaseAccessibleObject(Me)
		ElseIf TypeOf relatedObject Is CaptionAreaUIElement Then
			accObject = (New CaptionAreaUIElement.CaptionAreaAccessibleObject(TryCast(relatedObject, CaptionAreaUIElement))).AccessibleObject
		ElseIf TypeOf relatedObject Is DataAreaUIElement Then
			accObject = (New DataAreaUIElement.DataAreaAccessibleObject(TryCast(relatedObject, DataAreaUIElement))).AccessibleObject
		ElseIf TypeOf relatedObject Is AddNewRowButtonUIElement Then
			accObject = (New AddNewRowButtonUIElement.AddNewButtonAccessibleObject(TryCast(relatedObject, AddNewRowButtonUIElement))).AccessibleObject
		ElseIf TypeOf relatedObject Is AddNewBoxUIElement Then
			accObject = (New UIElementAccessibleObject(TryCast(relatedObject, UIElement), AccessibleRole.Grouping, SR.GetString("AccessibleName_AddNewBoxArea"))).AccessibleObject
		ElseIf TypeOf relatedObject Is GroupByButtonUIElement Then
			accObject = (New GroupByButtonUIElement.GroupByButtonAccessibleObject(TryCast(relatedObject, GroupByButtonUIElement))).AccessibleObject
		ElseIf TypeOf relatedObject Is GroupByBoxUIElement Then
			accObject = (New UIElementAccessibleObject(TryCast(relatedObject, UIElement), AccessibleRole.Grouping, SR.GetString("AccessibleName_GroupByBox"))).AccessibleObject
		ElseIf TypeOf relatedObject Is GroupByBandLabelUIElement Then
			accObject = (New GroupByBandLabelUIElement.GroupByBandlLabelAccessibleObject(TryCast(relatedObject, GroupByBandLabelUIElement))).AccessibleObject
		ElseIf TypeOf relatedObject Is GroupByBoxPromptUIElement Then
			accObject = (New GroupByBoxPromptUIElement.GroupByPromptAccessibleObject(TryCast(relatedObject, GroupByBoxPromptUIElement))).AccessibleObject
		End If

		Return accObject
	End Function

	' Calls through to AccessibilityNotifyClients unless the control is
	' disposed or doesn't have a handle.
	'
	Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As System.Windows.Forms.AccessibleEvents, ByVal childID As Integer)
		' Does nothing while the control is disposed or disposing, or before its handle exists.
		If Me.IsDisposed OrElse Me.Disposing OrElse Not Me.IsHandleCreated Then
			Return
		End If

		Me.AccessibilityNotifyClients(accEvent, childID)
	End Sub

#End Region ' Accessibility Object

#Region "ISupportPresets"

	''' <summary>
	''' DisplayLayout is always listed; the Appearance bit adds seven properties and the Behavior
	''' bit adds UpdateMode. Example: Appearance Or Behavior gives nine names, while a value with
	''' neither bit gives only DisplayLayout.
	''' </summary>
	Private Function ISupportPresets_GetPresetProperties(ByVal presetType As PresetType) As String() Implements ISupportPresets.GetPresetProperties
		Dim presetProperties As New ArrayList()

		presetProperties.Add("DisplayLayout")

		If (presetType And PresetType.Appearance) = PresetType.Appearance Then
			presetProperties.Add("BackColor")
			presetProperties.Add("BackgroundImage")
			presetProperties.Add("ForeColor")
			presetProperties.Add("FlatMode")
			presetProperties.Add("Font")
			presetProperties.Add("SupportThemes")
			presetProperties.Add("Text")
		End If

		If (presetType And PresetType.Behavior) = PresetType.Behavior Then
			presetProperties.Add("UpdateMode")
		End If

		Return CType(presetProperties.ToArray(GetType(String)), String())
	End Function

	Private Function GetPresetTargetTypeName() As String Implements ISupportPresets.GetPresetTargetTypeName
		' Preset files are matched against this type name, so grid and combo share the same
		' presets.
		Return "UltraGridBase"
	End Function

	Public Sub ApplyPresetFromXml(ByVal fileName As String, ByVal clearAllSettings As Boolean)
		' Loads a preset file and applies it to this control; clearAllSettings is passed on to
		' Apply.
		PresetSerializer.FromXml(fileName).Apply(Me, clearAllSettings)
	End Sub

	Public Sub ApplyPresetFromXml(ByVal fileName As String)
		' The single-argument overloads pass True for clearAllSettings.
		Me.ApplyPresetFromXml(fileName, True)
	End Sub

	Public Sub ApplyPresetFromBinary(ByVal fileName As String, ByVal clearAllSettings As Boolean)
		PresetSerializer.FromBinary(fileName).Apply(Me, clearAllSettings)
	End Sub

	Public Sub ApplyPresetFromBinary(ByVal fileName As String)
		Me.ApplyPresetFromBinary(fileName, True)
	End Sub

#End Region

#Region "CalcEngine Support"

	''' <summary>
	''' Handles dirty notifications only for references that belong to this grid. A formula
	''' reference bumps its value and visible counters and is redrawn. A formula target sets its
	''' verified counters one below its formula's current ones, so they no longer match: a formula
	''' at value counter 7 leaves the target at 6. A nested column reference always bumps its
	''' column's visible counter, and its value counter only for root-level rows, those with no
	''' parent row.
	''' </summary>
	Friend Sub OnCalcReferenceDirtied(ByVal sender As Object, ByVal e As UltraCalcReferenceEventArgs)
		Dim refx As IUltraCalcReference = RefUtils.GetUnderlyingReference(e.Reference)

		If TypeOf refx Is UltraGridRefBase AndAlso Me Is CType(refx, UltraGridRefBase).Grid Then

			If TypeOf refx Is FormulaRefBase Then
				Dim fr As FormulaRefBase = DirectCast(refx, FormulaRefBase)

				' Bump the counters so the formula's values get verified again
				' and its elements get invalidated.
				'
				fr.valueDirtyCounter += 1
				fr.visibleCounter += 1

				fr.InvalidateUIElement()
			ElseIf TypeOf refx Is FormulaTargetRefBase Then
				Dim target As FormulaTargetRefBase = CType(refx, FormulaTargetRefBase)
				Dim formulaRef As FormulaRefBase = target.ContainingFormulaRef

				If formulaRef IsNot Nothing Then
					target.verifiedValueDirtyCounter = formulaRef.valueDirtyCounter - 1
					target.verifiedRecalcVisibleVersion = formulaRef.visibleCounter - 1
				End If

				target.InvalidateUIElement()
			ElseIf TypeOf refx Is NestedColumnReference Then
				Dim r As NestedColumnReference = CType(refx, NestedColumnReference)
				r.Column.CalcReference.visibleCounter += 1

				If r.Rows.ParentRow Is Nothing Then
					r.Column.CalcReference.valueDirtyCounter += 1
				End If

				r.InvalidateUIElement()
			End If
		End If
	End Sub

	''' <summary>
	''' Does nothing when the layout is gone, calc notifications are suspended, or the grid is
	''' already registered with the current manager. Otherwise it leaves the old manager, requires a
	''' non-empty control Name when a new manager is set (else InvalidOperationException),
	''' subscribes to dirty notifications, adds the grid and its root reference, and lets the layout
	''' rehook its references. Example: moving from manager A to B leaves A and joins B; assigning B
	''' again returns at the comparison.
	''' </summary>
	Friend Sub RegisterWithCalcManager()
		If Me.DisplayLayout Is Nothing OrElse Me.DisplayLayout.CalcManagerNotificationsSuspended Then
			Return
		End If

		' If the last calc manager the grid was registered to is the same as the
		' one it's being registered to, then exit.
		'
		If Me.lastCalcManagerGridRegisteredTo Is Me.calcManagerValue Then
			Return
		End If

		Me.UnRegisterFromCalcManager()

		If Me.calcManagerValue IsNot Nothing Then
			Dim controlName As String = Me.Name
			If controlName Is Nothing OrElse controlName.Length = 0 Then
				Throw New InvalidOperationException("CalcManager requires that a unique name be given to every control participating with the calc manager.")
			End If
		End If

		Try
			If Me.calcManagerValue IsNot Nothing Then
				' Listen to dirty notifications so the affected elements get invalidated.
				'
				AddHandler Me.calcManagerValue.CalcEngineDirtyValue, AddressOf Me.OnCalcReferenceDirtied

				Me.calcManagerValue.AddParticipant(Me)

				Dim rootRef As IUltraCalcReference = CType(Me, IUltraCalcParticipant).RootReference

				If rootRef IsNot Nothing Then
					Me.calcManagerValue.AddReference(rootRef)
				End If
			End If

			If Me.DisplayLayout IsNot Nothing AndAlso Not Me.DisplayLayout.Disposed Then
				Me.DisplayLayout.RehookWithCalcManager(Me.lastCalcManagerGridRegisteredTo)
			End If
		Finally
			' Recorded in Finally, so it is stored even when registration throws partway through.
			Me.lastCalcManagerGridRegisteredTo = Me.calcManagerValue
		End Try
	End Sub

	' Removes the grid as a participant from the calc manager.
	'
	Friend Sub UnRegisterFromCalcManager()
		' Does nothing unless the grid is registered; the root reference and the participant are
		' removed from the manager recorded at registration.
		If Me.lastCalcManagerGridRegisteredTo IsNot Nothing Then
			Dim rootRef As IUltraCalcReference = CType(Me, IUltraCalcParticipant).RootReference

			Try
				RemoveHandler Me.calcManagerValue.CalcEngineDirtyValue, AddressOf Me.OnCalcReferenceDirtied

				If rootRef IsNot Nothing Then
					Me.lastCalcManagerGridRegisteredTo.RemoveReference(rootRef)
				End If

				Me.lastCalcManagerGridRegisteredTo.RemoveParticipant(Me)
			Finally
				Me.lastCalcManagerGridRegisteredTo = Nothing
			End Try
		End If
	End Sub

	' The calc manager the grid participates with. It can be set in code to share
	' the same calc manager between multiple grids.
	'
	<Browsable(False), DefaultValue(CType(Nothing, String))> _
	Public Property CalcManager() As IUltraCalcManager
		Get
			Return Me.calcManagerValue
		End Get
		Set(ByVal value As IUltraCalcManager)
			If Me.calcManagerValue IsNot value Then
				Me.UnRegisterFromCalcManager()

				Me.calcManagerValue = value

				' Register with the calc manager if the control has been initialized.
				' 
				If Not Me.Initializing Then
					Me.RegisterWithCalcManager()
				End If
			End If
		End Set
	End Property

	Private ReadOnly Property RootReference() As IUltraCalcReference Implements IUltraCalcParticipant.RootReference
		Get
			' The root calc reference is the layout's CalcReference, or Nothing once the layout is
			' gone.
			If Me.DisplayLayout Is Nothing Then
				Return Nothing
			End If

			Return Me.DisplayLayout.CalcReference
		End Get
	End Property

	Private Function GetDesignerReferences(ByVal formulaProvider As IFormulaProvider) As ReferenceNode Implements IUltraCalcParticipant.GetDesignerReferences
		' Wraps the layout's designer reference tree in a node for the layout's own calc
		' reference; without that reference the tree is returned unwrapped.
		Dim gridNode As ReferenceNode = If(Me.DisplayLayout IsNot Nothing, Me.DisplayLayout.GetDesignerReferences(), Nothing)

		If gridNode IsNot Nothing AndAlso Me.DisplayLayout.CalcReference IsNot Nothing Then
			Dim layoutRef As GridReference = Me.DisplayLayout.CalcReference

			gridNode = New ReferenceNode(layoutRef, New ReferenceNode() {gridNode}, False)
		End If

		Return gridNode
	End Function

	Private ReadOnly Property SuppressCalcSettings() As Boolean Implements IUltraCalcParticipant.SuppressCalcSettings
		Get
			' True for every control except the combo.
			Return Not TypeOf Me Is UltraCombo
		End Get
	End Property

	Private Sub RecreateReference() Implements IUltraCalcParticipant.RecreateReference
		' Rebuilds the layout's calc reference only while both the layout and the control are
		' alive.
		If Me.gridLayout IsNot Nothing AndAlso Not Me.gridLayout.Disposed AndAlso Not Me.Disposing AndAlso Not Me.IsDisposed Then
			Me.gridLayout.RecreateCalcReference()
		End If
	End Sub

#End Region ' CalcEngine Support   

#Region "EndUpdate And Refresh"

	''' <summary>
	''' Resumes painting the control after painting is suspended by the BeginUpdate method.
	''' </summary>
	''' <param name="invalidate">true to invalidate the control; otherwise, false.</param>
	Public Overrides Sub EndUpdate(ByVal invalidate As Boolean)
		' The cell child-element cache version is bumped only when the caller asks for
		' invalidation.
		If invalidate AndAlso Me.gridLayout IsNot Nothing Then
			Me.gridLayout.BumpCellChildElementsCacheVersion()
		End If

		MyBase.EndUpdate(invalidate)
	End Sub ' EndUpdate

	Public Overrides Sub Refresh()
		' Bump the cache version so the cell child elements get verified, and
		' force the main element to refresh its child elements.
		'
		If Me.gridLayout IsNot Nothing AndAlso Not Me.gridLayout.Disposed AndAlso Me.gridLayout.HasUIElement Then
			Me.gridLayout.BumpCellChildElementsCacheVersion()

			Me.gridLayout.DirtyGridElement(False, False)
		End If

		MyBase.Refresh()
	End Sub

#End Region

#Region "Events"

#Region "Notifications and Events"

	''' <remarks>
	''' <p class="body">This event will be fired before sorting is to occur. Unless
	''' the Cancel flag is set, sorting will then occur.</p>
	''' </remarks>
	<LocalizedDescription("LD_UltraGrid_E_BeforeSortChange")> _
	Public Custom Event BeforeSortChange As BeforeSortChangeEventHandler
		AddHandler(ByVal value As BeforeSortChangeEventHandler)
			Me.Events.AddHandler(EVENT_BEFORESORTCHANGE, value)
		End AddHandler
		RemoveHandler(ByVal value As BeforeSortChangeEventHandler)
			Me.Events.RemoveHandler(EVENT_BEFORESORTCHANGE, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BeforeSortChangeEventArgs)
			Dim eventHandler As BeforeSortChangeEventHandler = CType(Me.Events(EVENT_BEFORESORTCHANGE), BeforeSortChangeEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	''' <summary>
	''' This event and the ones below use the same pattern as FilterRow: handlers are kept in the
	''' Events list under their own shared key, and RaiseEvent passes on the caller's sender.
	''' </summary>
	<LocalizedDescription("LD_UltraGrid_E_AfterSortChange")> _
	Public Custom Event AfterSortChange As BandEventHandler
		AddHandler(ByVal value As BandEventHandler)
			Me.Events.AddHandler(EVENT_AFTERSORTCHANGE, value)
		End AddHandler
		RemoveHandler(ByVal value As BandEventHandler)
			Me.Events.RemoveHandler(EVENT_AFTERSORTCHANGE, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BandEventArgs)
			Dim eventHandler As BandEventHandler = CType(Me.Events(EVENT_AFTERSORTCHANGE), BandEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LD_UltraGrid_E_BeforeColPosChanged")> _
	Public Custom Event BeforeColPosChanged As BeforeColPosChangedEventHandler
		AddHandler(ByVal value As BeforeColPosChangedEventHandler)
			Me.Events.AddHandler(EVENT_BEFORECOLPOSCHANGED, value)
		End AddHandler
		RemoveHandler(ByVal value As BeforeColPosChangedEventHandler)
			Me.Events.RemoveHandler(EVENT_BEFORECOLPOSCHANGED, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BeforeColPosChangedEventArgs)
			Dim eventHandler As BeforeColPosChangedEventHandler = CType(Me.Events(EVENT_BEFORECOLPOSCHANGED), BeforeColPosChangedEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LD_UltraGrid_E_AfterColPosChanged")> _
	Public Custom Event AfterColPosChanged As AfterColPosChangedEventHandler
		AddHandler(ByVal value As AfterColPosChangedEventHandler)
			Me.Events.AddHandler(EVENT_AFTERCOLPOSCHANGED, value)
		End AddHandler
		RemoveHandler(ByVal value As AfterColPosChangedEventHandler)
			Me.Events.RemoveHandler(EVENT_AFTERCOLPOSCHANGED, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As AfterColPosChangedEventArgs)
			Dim eventHandler As AfterColPosChangedEventHandler = CType(Me.Events(EVENT_AFTERCOLPOSCHANGED), AfterColPosChangedEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LDR_UltraGrid_E_BeforeRowFilterChanged")> _
	Public Custom Event BeforeRowFilterChanged As BeforeRowFilterChangedEventHandler
		AddHandler(ByVal value As BeforeRowFilterChangedEventHandler)
			Me.Events.AddHandler(EVENT_BEFOREROWFILTERCHANGED, value)
		End AddHandler
		RemoveHandler(ByVal value As BeforeRowFilterChangedEventHandler)
			Me.Events.RemoveHandler(EVENT_BEFOREROWFILTERCHANGED, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BeforeRowFilterChangedEventArgs)
			Dim eventHandler As BeforeRowFilterChangedEventHandler = CType(Me.Events(EVENT_BEFOREROWFILTERCHANGED), BeforeRowFilterChangedEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LDR_UltraGrid_E_AfterRowFilterChanged")> _
	Public Custom Event AfterRowFilterChanged As AfterRowFilterChangedEventHandler
		AddHandler(ByVal value As AfterRowFilterChangedEventHandler)
			Me.Events.AddHandler(EVENT_AFTERROWFILTERCHANGED, value)
		End AddHandler
		RemoveHandler(ByVal value As AfterRowFilterChangedEventHandler)
			Me.Events.RemoveHandler(EVENT_AFTERROWFILTERCHANGED, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As AfterRowFilterChangedEventArgs)
			Dim eventHandler As AfterRowFilterChangedEventHandler = CType(Me.Events(EVENT_AFTERROWFILTERCHANGED), AfterRowFilterChangedEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LDR_UltraGrid_E_BeforeRowFilterDropDownPopulate")> _
	Public Custom Event BeforeRowFilterDropDownPopulate As BeforeRowFilterDropDownPopulateEventHandler
		AddHandler(ByVal value As BeforeRowFilterDropDownPopulateEventHandler)
			Me.Events.AddHandler(EVENT_BEFOREROWFILTERDROPDOWNPOPULATE, value)
		End AddHandler
		RemoveHandler(ByVal value As BeforeRowFilterDropDownPopulateEventHandler)
			Me.Events.RemoveHandler(EVENT_BEFOREROWFILTERDROPDOWNPOPULATE, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownPopulateEventArgs)
			Dim eventHandler As BeforeRowFilterDropDownPopulateEventHandler = CType(Me.Events(EVENT_BEFOREROWFILTERDROPDOWNPOPULATE), BeforeRowFilterDropDownPopulateEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LD_UltraGrid_E_BeforeRowFilterDropDown")> _
	Public Custom Event BeforeRowFilterDropDown As BeforeRowFilterDropDownEventHandler
		AddHandler(ByVal value As BeforeRowFilterDropDownEventHandler)
			Me.Events.AddHandler(EVENT_BEFOREROWFILTERDROPDOWN, value)
		End AddHandler
		RemoveHandler(ByVal value As BeforeRowFilterDropDownEventHandler)
			Me.Events.RemoveHandler(EVENT_BEFOREROWFILTERDROPDOWN, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownEventArgs)
			Dim eventHandler As BeforeRowFilterDropDownEventHandler = CType(Me.Events(EVENT_BEFOREROWFILTERDROPDOWN), BeforeRowFilterDropDownEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LD_UltraGrid_E_BeforeCustomRowFilterDialog")> _
	Public Custom Event BeforeCustomRowFilterDialog As BeforeCustomRowFilterDialogEventHandler
		AddHandler(ByVal value As BeforeCustomRowFilterDialogEventHandler)
			Me.Events.AddHandler(EVENT_BEFORECUSTOMROWFILTERDIALOG, value)
		End AddHandler
		RemoveHandler(ByVal value As BeforeCustomRowFilterDialogEventHandler)
			Me.Events.RemoveHandler(EVENT_BEFORECUSTOMROWFILTERDIALOG, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As BeforeCustomRowFilterDialogEventArgs)
			Dim eventHandler As BeforeCustomRowFilterDialogEventHandler = CType(Me.Events(EVENT_BEFORECUSTOMROWFILTERDIALOG), BeforeCustomRowFilterDialogEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	''' <remarks>
	''' <p class="body">This event will be fired when the value of a cell in the Filter
	''' row has been modified by the end user.</p>
	''' </remarks>
	<LocalizedDescription("LDR_UltraGrid_E_FilterCellValueChanged")> _
	Public Custom Event FilterCellValueChanged As FilterCellValueChangedEventHandler
		AddHandler(ByVal value As FilterCellValueChangedEventHandler)
			Me.Events.AddHandler(EVENT_FILTERCELLVALUECHANGED, value)
		End AddHandler
		RemoveHandler(ByVal value As FilterCellValueChangedEventHandler)
			Me.Events.RemoveHandler(EVENT_FILTERCELLVALUECHANGED, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As FilterCellValueChangedEventArgs)
			Dim eventHandler As FilterCellValueChangedEventHandler = CType(Me.Events(EVENT_FILTERCELLVALUECHANGED), FilterCellValueChangedEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	<LocalizedDescription("LDR_UltraGrid_E_InitializeRowsCollection")> _
	Public Custom Event InitializeRowsCollection As InitializeRowsCollectionEventHandler
		AddHandler(ByVal value As InitializeRowsCollectionEventHandler)
			Me.Events.AddHandler(EVENT_INITIALIZEROWSCOLLECTION, value)
		End AddHandler
		RemoveHandler(ByVal value As InitializeRowsCollectionEventHandler)
			Me.Events.RemoveHandler(EVENT_INITIALIZEROWSCOLLECTION, value)
		End RemoveHandler
		RaiseEvent(ByVal sender As Object, ByVal e As InitializeRowsCollectionEventArgs)
			Dim eventHandler As InitializeRowsCollectionEventHandler = CType(Me.Events(EVENT_INITIALIZEROWSCOLLECTION), InitializeRowsCollectionEventHandler)
			If eventHandler IsNot Nothing Then
				eventHandler(sender, e)
			End If
		End RaiseEvent
	End Event

	''' <summary>
	''' Each On method reads its delegate from the Events list at call time and raises it with Me as
	''' sender; derived classes can override these to act before or instead of raising.
	''' </summary>
	Protected Overridable Sub OnBeforeSortChange(ByVal e As BeforeSortChangeEventArgs)
		Dim eventHandler As BeforeSortChangeEventHandler = CType(Me.Events(EVENT_BEFORESORTCHANGE), BeforeSortChangeEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnAfterSortChange(ByVal e As BandEventArgs)
		Dim eventHandler As BandEventHandler = CType(Me.Events(EVENT_AFTERSORTCHANGE), BandEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnAfterColPosChanged(ByVal e As AfterColPosChangedEventArgs)
		Dim eventHandler As AfterColPosChangedEventHandler = CType(Me.Events(EVENT_AFTERCOLPOSCHANGED), AfterColPosChangedEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnBeforeColPosChanged(ByVal e As BeforeColPosChangedEventArgs)
		Dim eventHandler As BeforeColPosChangedEventHandler = CType(Me.Events(EVENT_BEFORECOLPOSCHANGED), BeforeColPosChangedEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnBeforeRowFilterDropDown(ByVal e As BeforeRowFilterDropDownEventArgs)
		Dim eventHandler As BeforeRowFilterDropDownEventHandler = CType(Me.Events(EVENT_BEFOREROWFILTERDROPDOWN), BeforeRowFilterDropDownEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnBeforeRowFilterDropDownPopulate(ByVal e As BeforeRowFilterDropDownPopulateEventArgs)
		Dim eventHandler As BeforeRowFilterDropDownPopulateEventHandler = CType(Me.Events(EVENT_BEFOREROWFILTERDROPDOWNPOPULATE), BeforeRowFilterDropDownPopulateEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnBeforeCustomRowFilterDialog(ByVal e As BeforeCustomRowFilterDialogEventArgs)
		Dim eventHandler As BeforeCustomRowFilterDialogEventHandler = CType(Me.Events(EVENT_BEFORECUSTOMROWFILTERDIALOG), BeforeCustomRowFilterDialogEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnAfterRowFilterChanged(ByVal e As AfterRowFilterChangedEventArgs)
		Dim eventHandler As AfterRowFilterChangedEventHandler = CType(Me.Events(EVENT_AFTERROWFILTERCHANGED), AfterRowFilterChangedEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnBeforeRowFilterChanged(ByVal e As BeforeRowFilterChangedEventArgs)
		Dim eventHandler As BeforeRowFilterChangedEventHandler = CType(Me.Events(EVENT_BEFOREROWFILTERCHANGED), BeforeRowFilterChangedEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnFilterCellValueChanged(ByVal e As FilterCellValueChangedEventArgs)
		Dim eventHandler As FilterCellValueChangedEventHandler = CType(Me.Events(EVENT_FILTERCELLVALUECHANGED), FilterCellValueChangedEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnInitializeRowsCollection(ByVal e As InitializeRowsCollectionEventArgs)
		Dim eventHandler As InitializeRowsCollectionEventHandler = CType(Me.Events(EVENT_INITIALIZEROWSCOLLECTION), InitializeRowsCollectionEventHandler)

		If eventHandler IsNot Nothing Then
			eventHandler(Me, e)
		End If
	End Sub

#Region "Event Objects"

	' Event handler objects.
	'
	Private Shared ReadOnly EVENT_FILTERROW As New Object()
	''' <summary>
	''' Each key is a distinct object, compared by reference in the Events list, and shared by all
	''' instances of the class.
	''' </summary>
	Private Shared ReadOnly EVENT_AFTERSORTCHANGE As New Object()
	Private Shared ReadOnly EVENT_BEFORESORTCHANGE As New Object()
	Private Shared ReadOnly EVENT_AFTERCOLPOSCHANGED As New Object()
	Private Shared ReadOnly EVENT_BEFORECOLPOSCHANGED As New Object()
	Private Shared ReadOnly EVENT_BEFOREROWFILTERCHANGED As New Object()
	Private Shared ReadOnly EVENT_AFTERROWFILTERCHANGED As New Object()
	Private Shared ReadOnly EVENT_BEFOREROWFILTERDROPDOWN As New Object()
	Private Shared ReadOnly EVENT_BEFORECUSTOMROWFILTERDIALOG As New Object()
	Private Shared ReadOnly EVENT_BEFOREROWFILTERDROPDOWNPOPULATE As New Object()
	Private Shared ReadOnly EVENT_FILTERCELLVALUECHANGED As New Object()
	Private Shared ReadOnly EVENT_INITIALIZEROWSCOLLECTION As New Object()

#End Region

#End Region

#End Region

#Region "FilterDropDown"

	''' <summary>
	''' Created on first access; OnMouseWheel tests HasFilterDropDown first, so a wheel event never
	''' creates the list.
	''' </summary>
	Friend ReadOnly Property FilterDropDown() As ValueList
		Get
			If Me.filterDropDownValue Is Nothing Then
				Me.filterDropDownValue = New ValueList()
			End If

			Return Me.filterDropDownValue
		End Get
	End Property

	Friend ReadOnly Property HasFilterDropDown() As Boolean
		Get
			' Reports whether the list exists without creating it.
			Return Me.filterDropDownValue IsNot Nothing
		End Get
	End Property

#End Region ' FilterDropDown

#Region "PrivateState functions"

	''' <summary>
	''' Returns a value whose bits represent the current internal state of the control.
	''' </summary>
	Protected Friend MustOverride Function GetCurrentState() As Long

	''' <summary>
	''' Returns the mappings between keys and the key actions of the control.
	''' </summary>
	Protected Friend MustOverride Function GetKeyActionMappings() As KeyActionMappingsBase

#End Region

#Region "UIElement Handling Functions"

	''' <summary>
	''' Used to change the active row
	''' </summary>
	Protected Friend MustOverride Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, _
		ByVal scrollIntoView As Boolean) As Boolean

	''' <summary>
	''' The Boolean result gates SetActiveRow: False abandons the change of active row.
	''' </summary>
	Protected Friend MustOverride Function OnActiveRowCleared(ByVal update As Boolean) As Boolean

	Protected Friend MustOverride Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean

	Protected Friend MustOverride Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)

	''' <summary>
	''' Indicates whether the grid or combo is in the middle of firing the Initialize Layout
	''' event.
	''' </summary>
	Protected Friend MustOverride ReadOnly Property InInitializeLayout() As Boolean

	Protected Friend MustOverride Function IsEventInProgress(ByVal eventId As [Enum]) As Boolean

#End Region

#Region "Handling Text Changes (IUIElementProvider/IUIElementTextProvider)"

	Private Function IUIElementTextProvider_GetText(ByVal element As DependentTextUIElement) As String Implements IUIElementTextProvider.GetText
		' The main element's caption text is the control's Text.
		Return Me.Text
	End Function

	Private Function IUIElementTextProvider_IsMultiLine(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsMultiLine
		Return False
	End Function

	Private Function IUIElementTextProvider_WrapText(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.WrapText
		' Text wraps only when it is multiline, which this class never reports, so it does not
		' wrap.
		Return CType(Me, IUIElementTextProvider).IsMultiLine(element)
	End Function

	Private Sub IUIElementTextProvider_GetTextPadding(ByVal element As DependentTextUIElement, ByRef padding As Size) Implements IUIElementTextProvider.GetTextPadding
		' Two pixels of padding on each axis around the caption text.
		padding.Width = 2
		padding.Height = 2
	End Sub

	Private Function IUIElementTextProvider_IsVertical(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsVertical
		Return False
	End Function

	Private Sub IUIElementTextProvider_AdjustTextDisplayRect(ByVal element As DependentTextUIElement, ByRef displayRect As Rectangle) Implements IUIElementTextProvider.AdjustTextDisplayRect
	End Sub

	Private Function IUIElementTextProvider_HotkeyPrefix(ByVal element As DependentTextUIElement) As System.Drawing.Text.HotkeyPrefix Implements IUIElementTextProvider.HotkeyPrefix
		Return System.Drawing.Text.HotkeyPrefix.None
	End Function

	Private Function IUIElementProvider_GetBorderStyle(ByVal element As UIElement) As UIElementBorderStyle Implements IUIElementProvider.GetBorderStyle
		Return UIElementBorderStyle.Raised
	End Function

	Private Function IUIElementProvider_GetCursor(ByVal element As UIElement) As Cursor Implements IUIElementProvider.GetCursor
		' Uses the cursor of the main element's parent element.
		Return Me.gridLayout.UIElement.Parent.Cursor
	End Function

	Private Function IUIElementProvider_GetBorderSides(ByVal element As UIElement) As Border3DSide Implements IUIElementProvider.GetBorderSides
		' Borders are drawn on all four sides and the middle.
		Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom Or Border3DSide.Middle
	End Function

	Private Sub IUIElementProvider_InitElementAppearance(ByVal element As UIElement, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IUIElementProvider.InitElementAppearance
	End Sub

#End Region

#Region "UltraGridBaseAccessibleObject"

	''' <summary>
	''' Accessible object for the control, exposed as a table whose children are listed in a fixed
	''' order: the focused object, accessible child elements, band column headers, the template
	''' add-row and rows, band card scroll bars, then the base class's children.
	''' </summary>
	Protected Class UltraGridBaseAccessibleObject
		Inherits UltraControlBase.UltraControlAccessibleObject

		Private gridValue As UltraGridBase

		Public Sub New(ByVal grid As UltraGridBase)
			' The base object is built on the control that actually displays the grid, which can
			' differ from the grid itself.
			MyBase.New(grid.ControlForGridDisplay)
			Me.gridValue = grid
		End Sub

		Public Overrides ReadOnly Property Bounds() As Rectangle
			Get
				Return MyBase.Bounds
			End Get
		End Property

		''' <summary>
		''' Walks the child groups in order, subtracting each group's size from index until it falls
		''' inside one. Example: focused owner, two accessible elements, one band with headers, no
		''' template row and ten rows: 0 is the focused object, 1 and 2 the elements, 3 the headers,
		''' 4 to 13 rows 0 to 9, and later indexes go to card scroll bars, then the base children.
		''' </summary>
		Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
			Dim gridElement As UIElement = Me.gridValue.DisplayLayout.UIElement

			If gridElement Is Nothing Then
				Return Nothing
			End If

			' The focused object comes first.
			If Me.Owner.Focused Then
				Dim focusedObject As AccessibleObject = Me.GetFocused()
				If index = 0 Then
					' Child elements are verified before the focused object is returned as the
					' first child.
					gridElement.VerifyChildElements()
					Return focusedObject
				End If
				index -= 1
			End If

			' Then the accessible child elements.
			For i As Integer = 0 To gridElement.ChildElements.Count - 1
				Dim childElement As UIElement = gridElement.ChildElements(i)
				If childElement.IsAccessibleElement Then
					If index = 0 Then
						Return childElement.AccessibilityInstance
					End If
					index -= 1
				End If
			Next

			' Then the column headers of the bands.
			Dim band As UltraGridBand
			For Each band In Me.gridValue.DisplayLayout.Bands
				If band.ColHeadersAccessibilityObject IsNot Nothing Then
					If index = 0 Then
						Return band.ColHeadersAccessibilityObject
					End If
					index -= 1
				End If
			Next

			' Then the rows, including the template add-row.
			If Me.gridValue.DisplayLayout.Rows.TemplateRowLocationDefault = TemplateAddRowLocation.Top Then
				If index = 0 Then
					Return Me.gridValue.DisplayLayout.Rows.TemplateAddRow.AccessibilityObject
				End If
				index -= 1
			End If

			' Regular rows follow a top template row, so index is tested against the row count
			' before the bottom template row is considered.
			If index >= 0 AndAlso index < Me.gridValue.DisplayLayout.Rows.Count Then
				Return Me.gridValue.DisplayLayout.Rows(index).AccessibilityObject
			End If

			index -= Me.gridValue.DisplayLayout.Rows.Count

			If Me.gridValue.DisplayLayout.Rows.TemplateRowLocationDefault = TemplateAddRowLocation.Bottom Then
				If index = 0 Then
					Return Me.gridValue.DisplayLayout.Rows.TemplateAddRow.AccessibilityObject
				End If
				index -= 1
			End If

			' Then the card scrollbars of the bands.
			For Each band In Me.gridValue.DisplayLayout.Bands
				Dim cardScrollbar As AccessibleObject = band.CardScrollbarAccessibilityObject
				If cardScrollbar IsNot Nothing Then
					If index = 0 Then
						Return cardScrollbar
					End If
					index -= 1
				End If
			Next

			Return MyBase.GetChild(index)
		End Function

		''' <summary>
		''' Counts the same groups that GetChild walks; the template add-row is counted whenever its
		''' location is not None, while GetChild returns it only at Top or Bottom.
		''' </summary>
		Public Overrides Function GetChildCount() As Integer
			Dim count As Integer = 0
			Dim gridElement As UIElement = Me.gridValue.DisplayLayout.UIElement

			If gridElement Is Nothing Then
				Return 0
			End If

			If Me.Owner.Focused Then
				count += 1
			End If

			For i As Integer = 0 To gridElement.ChildElements.Count - 1
				Dim childElement As UIElement = gridElement.ChildElements(i)
				If childElement.IsAccessibleElement Then
					count += 1
				End If
			Next

			Dim band As UltraGridBand
			For Each band In Me.gridValue.DisplayLayout.Bands
				If band.ColHeadersAccessibilityObject IsNot Nothing Then
					count += 1
				End If

				If band.CardScrollbarAccessibilityObject IsNot Nothing Then
					count += 1
				End If
			Next

			count += Me.gridValue.DisplayLayout.Rows.Count

			If Me.gridValue.DisplayLayout.Rows.TemplateRowLocationDefault <> TemplateAddRowLocation.None Then
				count += 1
			End If

			count += MyBase.GetChildCount()

			Return count
		End Function

		''' <summary>
		''' With focus in the grid this returns the active cell's focused object, or else the active
		''' row, or else this object; without focus it defers to the base lookup of the focused
		''' child control.
		''' </summary>
		Public Overrides Function GetFocused() As AccessibleObject
			If Me.gridValue.Focused Then
				If Me.gridValue.ActiveRow IsNot Nothing Then
					If TypeOf Me.gridValue Is UltraGrid Then
						Dim activeCell As UltraGridCell = CType(Me.gridValue, UltraGrid).ActiveCell
						If activeCell IsNot Nothing Then
							Return activeCell.AccessibilityObject.GetFocused()
						End If
					End If

					Return Me.gridValue.ActiveRow.AccessibilityObject
				End If

				Return Me
			End If

			Return MyBase.GetFocusedChildControl()
		End Function

		Public Overrides Function GetSelected() As AccessibleObject
			' Only the grid with focus, an active row and an active cell reports a selected
			' object; every other case returns Nothing.
			If Me.gridValue.Focused AndAlso Me.gridValue.ActiveRow IsNot Nothing AndAlso TypeOf Me.gridValue Is UltraGrid Then
				Dim activeCell As UltraGridCell = CType(Me.gridValue, UltraGrid).ActiveCell
				If activeCell IsNot Nothing Then
					Return activeCell.AccessibilityObject.GetSelected()
				End If
			End If

			Return Nothing
		End Function

		Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
			' The base hit test runs first; only when it lands on this object is the grid's main
			' element asked for a finer hit.
			Dim hitObject As AccessibleObject = MyBase.HitTest(x, y)

			If hitObject IsNot Me Then
				Return hitObject
			End If

			Dim gridElement As UIElement = Me.gridValue.DisplayLayout.UIElement

			If gridElement Is Nothing Then
				Return Nothing
			End If

			Return gridElement.HitTest(x, y)
		End Function

		Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
			' Navigation is delegated to the main element; it returns Nothing while there is no
			' element.
			Dim gridElement As UIElement = Me.gridValue.DisplayLayout.UIElement

			If gridElement Is Nothing Then
				Return Nothing
			End If

			Return gridElement.Navigate(navdir)
		End Function

		Public Overrides ReadOnly Property Role() As AccessibleRole
			Get
				' Defaults to Table; a role set through the control's AccessibleRole property
				' takes precedence.
				If Me.gridValue.AccessibleRole <> AccessibleRole.Default Then
					Return MyBase.Role
				End If

				Return AccessibleRole.Table
			End Get
		End Property

		Public ReadOnly Property Grid() As UltraGridBase
			Get
				' The grid this accessible object was created for.
				Return Me.gridValue
			End Get
		End Property
	End Class

#End Region

End Class
