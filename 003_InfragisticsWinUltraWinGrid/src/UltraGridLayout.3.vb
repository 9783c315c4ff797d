' Holds the grid layout's display and behavior settings and its lazily built sub-objects: the root
' rows collection, the override, value lists, the group-by box and the add-new box. Sub-objects
' are created on first read and hooked to the base SubObjectPropChangeHandler. The matching Has
' properties test the backing field instead, so ShouldSerialize and Reset methods never allocate
' an object just to inspect it. Most setters skip unchanged values, validate the enum or range,
' store the value and then call NotifyPropChange. Changes to ViewStyle or ViewStyleBand go through
' ClearViewStyle, which drops the cached view style object and bumps several version counters, so
' the next read of ViewStyleImpl rebuilds it.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Soap

#End Region 'Imports

Partial Public Class UltraGridLayout

    ''' <summary>
    ''' Stored scrollbar setting; ScrollbarsResolved may replace Automatic with a value worked out
    ''' from a drop-down host.
    ''' </summary>
    Private _scrollbars As Scrollbars
    Private _viewStyle As ViewStyle
    ''' <summary>
    ''' Band arrangement, combined with _viewStyle in ViewStyleImpl to choose the view style
    ''' implementation.
    ''' </summary>
    Private _viewStyleBand As ViewStyleBand
    ''' <summary>
    ''' Spacing between bands; the setter rejects negative values, and 5 is the default shared by
    ''' ResetInterBandSpacing and ShouldSerializeInterBandSpacing.
    ''' </summary>
    Private _interBandSpacing As Integer
    ''' <summary>
    ''' Column scroll region limit; must be at least 1, default 10. The getter reports 1 while
    ''' AutoFitStyle is ResizeAllColumns.
    ''' </summary>
    Private _maxColScrollRegions As Integer
    ''' <summary>
    ''' Row scroll region limit; must be at least 1, default 10. Lowering it trims the existing row
    ''' scroll regions.
    ''' </summary>
    Private _maxRowScrollRegions As Integer
    Private _rowConnectorColor As System.Drawing.Color
    Private _rowConnectorStyle As RowConnectorStyle
    Private _tabNavigation As TabNavigation
    ''' <summary>
    ''' Root rows collection, created on the first read of Rows and released by DisposeRows.
    ''' </summary>
    Private _rows As RowsCollection
    ''' <summary>
    ''' Counter that only BumpBandCardViewVersion changes, by incrementing it; readers compare it
    ''' against a value they saved earlier to detect changes.
    ''' </summary>
    Private _bandCardViewVersion As Integer
    Private _valuelists As ValueListsCollection
    ''' <summary>
    ''' Cached view style object. Nothing means the next read of ViewStyleImpl rebuilds it from
    ''' _viewStyle and _viewStyleBand, and ClearViewStyle forces that rebuild.
    ''' </summary>
    Private _viewStyleImpl As ViewStyleBase

#Region "Grid Data Properties"

    ''' <summary>
    ''' Resolves the group-by row selection strategy. A non-null strategy from the override wins.
    ''' Otherwise one SelectionStrategyExtended is built for the grid and cached in
    ''' selectionStrategyGroupByRow. Returns Nothing when _grid is not an UltraGrid, including when
    ''' it is Nothing.
    ''' </summary>
    Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyGroupByRow() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyGroupByRow
        Get
            Dim gridAsUltra As UltraGrid = TryCast(Me._grid, UltraGrid)

            If gridAsUltra Is Nothing Then
                Return Nothing
            End If

            Dim strategy As SelectionStrategyBase = Nothing

            ' HasOverride reads the field, so no override object is created here. An override that
            ' returns Nothing falls through to the layout's own cached strategy.
            If Me.HasOverride Then
                strategy = CType(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyGroupByRow
            End If

            If strategy Is Nothing Then
                If Me.selectionStrategyGroupByRow Is Nothing Then
                    Me.selectionStrategyGroupByRow = New SelectionStrategyExtended(gridAsUltra)
                End If

                strategy = Me.selectionStrategyGroupByRow
            End If

            Return strategy
        End Get
    End Property

    ''' <summary>
    ''' Same resolution as the group-by row strategy, but cached in a separate field, so the column
    ''' strategy and the group-by row strategy are distinct instances.
    ''' </summary>
    Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyColumn() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyColumn
        Get
            Dim gridAsUltra As UltraGrid = TryCast(Me._grid, UltraGrid)

            If gridAsUltra Is Nothing Then
                Return Nothing
            End If

            Dim strategy As SelectionStrategyBase = Nothing

            If Me.HasOverride Then
                strategy = CType(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyColumn
            End If

            If strategy Is Nothing Then
                If Me.selectionStrategyColumn Is Nothing Then
                    Me.selectionStrategyColumn = New SelectionStrategyExtended(gridAsUltra)
                End If

                strategy = Me.selectionStrategyColumn
            End If

            Return strategy
        End Get
    End Property

    ''' <summary>
    ''' Built once per allocation: an empty collection is initialized against Bands(0) with Nothing
    ''' for the other two arguments, marked dirty, and then its initialize event is raised. Band 0
    ''' must therefore exist on the first read. After DisposeRows, the next read repeats the whole
    ''' sequence.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public ReadOnly Property Rows() As RowsCollection
        Get
            If Me._rows Is Nothing Then
                Me._rows = RowsCollection.CreateEmptyRowsCollection()
                Me._rows.Initialize(Me.Bands(0), Nothing, Nothing)
                Me._rows.DirtyRows()
                Me._rows.FireInitializeRowsCollection()
            End If

            Return Me._rows
        End Get
    End Property

    ''' <summary>
    ''' Lets internal code check whether the root rows exist without triggering lazy creation and
    ''' its initialize event.
    ''' </summary>
    Friend ReadOnly Property IsRowsCollectionAllocated() As Boolean
        Get
            Return Not Me._rows Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Clears the field after disposing, so the next Rows read builds and initializes a fresh
    ''' collection instead of returning a disposed one.
    ''' </summary>
    Friend Sub DisposeRows()
        If Not Me._rows Is Nothing Then
            Me._rows.Dispose()
            Me._rows = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the cached object or builds one. For example, MultiBand with Horizontal gives
    ''' ViewStyleHorizontal, and MultiBand with OutlookGroupBy gives ViewStyleOutlookGroupBy.
    ''' SingleBand with OutlookGroupBy gives ViewStyleOutlookGroupBySingle, and SingleBand with
    ''' Vertical gives ViewStyleSingle. The result stays cached until ClearViewStyle sets the field
    ''' to Nothing.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property ViewStyleImpl() As ViewStyleBase
        Get
            If Not Me._viewStyleImpl Is Nothing Then
                Return Me._viewStyleImpl
            End If

            Dim gridBase As UltraGridBase

            gridBase = Me.Grid

            ' if we are not hosted on a grid or grid type is ultragrid,
            ' then create the appropriate view style based on members
            '
            If Me.Grid Is Nothing OrElse TypeOf gridBase Is UltraGrid Then

                ' Any view style other than MultiBand takes the Else branch.
                If Me._viewStyle = ViewStyle.MultiBand Then
                    If Me._viewStyleBand = ViewStyleBand.Horizontal Then
                        Me._viewStyleImpl = New ViewStyleHorizontal(Me)
                    ElseIf Me._viewStyleBand = ViewStyleBand.Vertical Then
                        Me._viewStyleImpl = New ViewStyleVertical(Me)
                    Else
                        ' Reached for any band value other than Horizontal or Vertical.
                        Me._viewStyleImpl = New ViewStyleOutlookGroupBy(Me)
                    End If
                Else
                    If ViewStyleBand.OutlookGroupBy = Me.ViewStyleBand Then
                        Me._viewStyleImpl = New ViewStyleOutlookGroupBySingle(Me)
                    Else
                        Me._viewStyleImpl = New ViewStyleSingle(Me)
                    End If
                End If
            Else
                '  this is temporary code, the sim grid is currently being hosted on a grid type that it does not
                'support so we'll use the single band view until we implement the sim view style
                '
                Me._viewStyleImpl = New ViewStyleSingle(Me)
            End If

            Return Me._viewStyleImpl
        End Get
    End Property

    ''' <summary>
    ''' The getter creates the override on first read and subscribes the base change handler to it.
    ''' The setter stores whatever object it is given, including Nothing, and notifies only when the
    ''' reference changes. The setter adds no SubObjectPropChanged handler.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    LocalizedDescription("LD_UltraGridLayout_P_Override"), LocalizedCategory("LC_Behavior")> _
    Public Overloads Property [Override]() As UltraGridOverride
        Get
            If Me.overrideObj Is Nothing Then
                Me.overrideObj = New UltraGridOverride(Me)
                AddHandler Me.overrideObj.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me.overrideObj
        End Get
        Set(ByVal Value As UltraGridOverride)
            If Not Value Is Me.overrideObj Then
                Me.overrideObj = Value
                MyBase.NotifyPropChange(PropertyIds.Override, Nothing)
            End If
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasOverride() As Boolean
        Get
            Return Not Me.overrideObj Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' The HasOverride check comes first so that serialization never allocates an override; an
    ''' existing one serializes only if it reports non-default state.
    ''' </summary>
    Protected Function ShouldSerializeOverride() As Boolean
        Return Me.HasOverride AndAlso Me.overrideObj.ShouldSerialize()
    End Function

    Public Overloads Sub ResetOverride()
        ' Don't create the object by accessing the Override property.
        If Me.HasOverride = False Then
            Exit Sub
        End If

        ' HasOverride was True, so this read returns the existing object rather than creating one.
        Me.Override.Reset()
    End Sub


    ''' <summary>
    ''' Returns the field as is, possibly Nothing, for internal callers that must not trigger lazy
    ''' creation.
    ''' </summary>
    Friend ReadOnly Property OverrideInternal() As UltraGridOverride
        Get

            Return Me.overrideObj
        End Get
    End Property

    ''' <summary>
    ''' Created on first read, sharing the layout's Appearances collection, and hooked to the base
    ''' change handler so edits inside the lists notify the layout.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    LocalizedDescription("LD_UltraGridLayout_P_ValueLists"), LocalizedCategory("LC_Data")> _
    Public ReadOnly Property ValueLists() As ValueListsCollection
        Get
            If Me._valuelists Is Nothing Then
                Me._valuelists = New ValueListsCollection(Me.Appearances)

                AddHandler Me._valuelists.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._valuelists
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Function ShouldSerializeValueLists() As Boolean
        ' An allocated but empty collection is not serialized.
        Return Me.HasValueLists AndAlso Me._valuelists.Count > 0
    End Function

    ''' <summary>
    ''' Empties the collection but keeps the instance and its handler. Does nothing if the lists
    ''' were never created.
    ''' </summary>
    Public Sub ResetValueLists()
        If Not Me._valuelists Is Nothing Then
            Me._valuelists.Clear()
        End If
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasValueLists() As Boolean
        Get
            Return Not Me._valuelists Is Nothing
        End Get
    End Property


    ''' <summary>
    ''' Created on first read and hooked to the base change handler, so group-by box property
    ''' changes propagate through the layout.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    LocalizedCategory("LC_Display"), LocalizedDescription("LD_UltraGridLayout_P_GroupByBox")> _
    Public ReadOnly Property GroupByBox() As GroupByBox
        Get
            If Me._groupByBox Is Nothing Then
                Me._groupByBox = New GroupByBox(Me)

                AddHandler Me._groupByBox.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._groupByBox
        End Get
    End Property

    Protected Function ShouldSerializeGroupByBox() As Boolean
        ' HasGroupByBox is checked first, so the GroupByBox read that follows returns the existing
        ' object instead of creating one.
        Return Me.HasGroupByBox AndAlso Me.GroupByBox.ShouldSerialize()
    End Function

    Public Sub ResetGroupByBox()
        If Me.HasGroupByBox Then
            Me.GroupByBox.Reset()
        End If
    End Sub

    Friend ReadOnly Property HasGroupByBox() As Boolean
        Get
            Return Not Me._groupByBox Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and hooked to the base change handler, like the group-by box.
    ''' </summary>
    <LocalizedDescription("LD_UltraGridLayout_P_AddNewBox"), LocalizedCategory("LC_Display"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property AddNewBox() As AddNewBox
        Get
            If Me._addNewBox Is Nothing Then
                Me._addNewBox = New AddNewBox(Me)

                AddHandler Me._addNewBox.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._addNewBox
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasAddNewBox() As Boolean
        Get
            Return Not Me._addNewBox Is Nothing
        End Get
    End Property

    Protected Function ShouldSerializeAddNewBox() As Boolean
        Return Me.HasAddNewBox AndAlso Me._addNewBox.ShouldSerialize()
    End Function

    Public Overloads Sub ResetAddNewBox()
        If Me.HasAddNewBox Then
            Me._addNewBox.Reset()
        End If
    End Sub

#End Region

#Region "Layout Properties"

    ''' <summary>
    ''' Hosting grid; may be Nothing, which several members below check before using it.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Grid() As UltraGridBase
        Get
            Return Me._grid
        End Get
    End Property


    ''' <summary>
    ''' Default resolves to Solid on a print layout and InsetSoft otherwise; any explicit value is
    ''' returned unchanged.
    ''' </summary>
    Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
        Get
            If Me._borderStyle = UIElementBorderStyle.Default Then
                If Me.IsPrintLayout Then
                    Return UIElementBorderStyle.Solid
                Else
                    Return UIElementBorderStyle.InsetSoft
                End If
            Else
                Return Me._borderStyle
            End If
        End Get
    End Property


    <LocalizedDescription("LD_UltraGridLayout_P_BorderStyle"), LocalizedCategory("LC_Display")> _
    Public Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me._borderStyle
        End Get
        Set(ByVal Value As UIElementBorderStyle)
            ' Validation runs only when the value differs, so assigning the current value never
            ' throws or notifies. ResetBorderStyle goes through this setter and notifies only if
            ' the value was not already Default.
            If Value <> Me._borderStyle Then
                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
                End If

                Me._borderStyle = Value

                MyBase.NotifyPropChange(PropertyIds.BorderStyle, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeBorderStyle() As Boolean
        Return Me._borderStyle <> UIElementBorderStyle.Default
    End Function

    Public Sub ResetBorderStyle()
        Me.BorderStyle = UIElementBorderStyle.Default
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_InterBandSpacing"), LocalizedCategory("LC_Display")> _
    Public Property InterBandSpacing() As Integer
        Get
            Return Me._interBandSpacing
        End Get
        Set(ByVal Value As Integer)
            ' Zero is accepted and only negative values are rejected; the equality check comes
            ' first, so the stored value is never negative.
            If Value <> Me._interBandSpacing Then
                If Value < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_163"), SR.GetString("LE_ArgumentOutOfRangeException_332"))
                End If

                Me._interBandSpacing = Value

                MyBase.NotifyPropChange(PropertyIds.InterBandSpacing, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeInterBandSpacing() As Boolean
        Return Me._interBandSpacing <> 5
    End Function

    Public Sub ResetInterBandSpacing()
        Me.InterBandSpacing = 5
    End Sub



    ''' <summary>
    ''' Removes regions from the end backwards. For example, with currentCount 5 and newLimit 3, i =
    ''' 5 removes index 4 and i = 4 removes index 3, leaving 3. When currentCount is not above
    ''' newLimit, the loop body never runs. Only row scroll regions are affected.
    ''' </summary>
    Private Shadows Sub ApplyNewLimit(ByVal newLimit As Integer, ByVal currentCount As Integer)
        ' remove scroll regions which no longer can be allocated
        Dim i As Integer
        For i = currentCount To newLimit + 1 Step -1
            Me._rowScrollRegions.RemoveAt(i - 1)
        Next i
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_MaxColScrollRegions"), LocalizedCategory("LC_Behavior")> _
    Public Property MaxColScrollRegions() As Integer
        Get
            ' Reports 1 under ResizeAllColumns without changing the stored limit, which is
            ' returned again once AutoFitStyle changes.
            If UltraWinGrid.AutoFitStyle.ResizeAllColumns = Me.AutoFitStyle Then
                Return 1
            End If
            Return Me._maxColScrollRegions
        End Get
        Set(ByVal Value As Integer)
            ' The range check comes before the equality check, so zero or negative always throws.
            If Value <= 0 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_165"), SR.GetString("LE_ArgumentOutOfRangeException_333"))
            End If

            If Value <> Me._maxColScrollRegions Then
                Me._maxColScrollRegions = Value

                MyBase.NotifyPropChange(PropertyIds.MaxColScrollRegions, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMaxColScrollRegions() As Boolean
        ' Compares the stored field, not the getter, so a stored limit other than 10 still
        ' serializes while ResizeAllColumns masks it.
        Return Me._maxColScrollRegions <> 10
    End Function

    Public Sub ResetMaxColScrollRegions()
        Me.MaxColScrollRegions = 10
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_MaxRowScrollRegions"), LocalizedCategory("LC_Behavior")> _
    Public Property MaxRowScrollRegions() As Integer
        Get
            Return Me._maxRowScrollRegions
        End Get
        Set(ByVal Value As Integer)
            If Value <= 0 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_167"), SR.GetString("LE_ArgumentOutOfRangeException_333"))
            End If

            If Value <> Me._maxRowScrollRegions Then
                Me._maxRowScrollRegions = Value

                ' Unlike the column limit, lowering this limit trims existing row scroll regions
                ' immediately, before the change notification.
                If Not Me._rowScrollRegions Is Nothing Then
                    Me.ApplyNewLimit(Value, Me._rowScrollRegions.Count)
                End If

                MyBase.NotifyPropChange(PropertyIds.MaxRowScrollRegions, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMaxRowScrollRegions() As Boolean
        Return Me._maxRowScrollRegions <> 10
    End Function

    Public Sub ResetMaxRowScrollRegions()
        Me.MaxRowScrollRegions = 10
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_RowConnectorColor"), LocalizedCategory("LC_Appearance")> _
    Public Property RowConnectorColor() As System.Drawing.Color
        Get
            Return Me._rowConnectorColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Value <> Me._rowConnectorColor Then
                Me._rowConnectorColor = Value

                MyBase.NotifyPropChange(PropertyIds.RowConnectorColor, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeRowConnectorColor() As Boolean
        ' System.Drawing.Color equality also compares how the color was created, so an ARGB color
        ' equal in value to ControlDark still counts as non-default and is serialized.
        Return Me._rowConnectorColor <> System.Drawing.SystemColors.ControlDark
    End Function

    Public Sub ResetRowConnectorColor()
        Me.RowConnectorColor = System.Drawing.SystemColors.ControlDark
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_RowConnectorStyle"), LocalizedCategory("LC_Appearance")> _
    Public Property RowConnectorStyle() As RowConnectorStyle
        Get
            Return Me._rowConnectorStyle
        End Get
        Set(ByVal Value As RowConnectorStyle)
            If Value <> Me._rowConnectorStyle Then
                If Not [Enum].IsDefined(GetType(RowConnectorStyle), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_168"))
                End If

                Me._rowConnectorStyle = Value

                MyBase.NotifyPropChange(PropertyIds.RowConnectorStyle, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeRowConnectorStyle() As Boolean
        Return Me._rowConnectorStyle <> RowConnectorStyle.Default
    End Function

    Public Sub ResetRowConnectorStyle()
        Me.RowConnectorStyle = RowConnectorStyle.Default
    End Sub

    ''' <summary>
    ''' Boolean view of AutoFitStyle. It reads True only for ResizeAllColumns, so ExtendLastColumn
    ''' reads as False. Assigning False sets None, which also replaces ExtendLastColumn.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <LocalizedDescription("LD_UltraGridLayout_P_AutoFitColumns"), LocalizedCategory("LC_Behavior")> _
    <Obsolete("Use AutoFitStyle property instead", False)> _
    Public Property AutoFitColumns() As Boolean
        Get
            Return UltraWinGrid.AutoFitStyle.ResizeAllColumns = Me.AutoFitStyle
        End Get
        Set(ByVal Value As Boolean)
            Me.AutoFitStyle = If(Value, UltraWinGrid.AutoFitStyle.ResizeAllColumns, UltraWinGrid.AutoFitStyle.None)
        End Set
    End Property
    ''' <summary>
    ''' Forwards the reset to every band, skipping Nothing entries; does nothing before the bands
    ''' collection exists.
    ''' </summary>
    Friend Sub ResetAutoFit_ColumnLastAdjustmentFullyAppliedToIndex()

        If Not Me._bands Is Nothing Then
            For i As Integer = 0 To Me._bands.Count - 1
                Dim band As UltraGridBand = Me._bands(i)

                If Not band Is Nothing Then
                    band.ResetAutoFit_ColumnLastAdjustmentFullyAppliedToIndex()
                End If
            Next
        End If

    End Sub

    Protected Function ShouldSerializeAutoFitColumns() As Boolean
        ' This absolutely should not serialize the AutoFitColumns property.
        ' It is obsolete.
        Return False
    End Function

    Public Sub ResetAutoFitColumns()
        ' Resetting the boolean property resets AutoFitStyle to None.
        Me.ResetAutoFitStyle()
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_AutoFitStyle"), LocalizedCategory("LC_Behavior")> _
    Public Property AutoFitStyle() As AutoFitStyle
        Get
            Return Me._autoFitStyle
        End Get
        Set(ByVal Value As AutoFitStyle)
            ' Validation and both notifications happen only when the value actually changes.
            If Value <> Me._autoFitStyle Then
                ' Validate
                GridUtils.ValidateEnum(GetType(AutoFitStyle), Value)

                Me._autoFitStyle = Value

                MyBase.NotifyPropChange(PropertyIds.AutoFitStyle)

                ' Notify the old obsolete property that we changed too. This will
                ' ensure that the Designer Property Window will update its contents.
                ' (See BR00584 for reference.) This notification should not be obsolete
                ' or it will cause a compiler warning.
                MyBase.NotifyPropChange(PropertyIds.AutoFitColumns)

            End If
        End Set
    End Property


    Friend ReadOnly Property AutoFitAllColumns() As Boolean
        Get
            Return UltraWinGrid.AutoFitStyle.ResizeAllColumns = Me.AutoFitStyle
        End Get
    End Property

    Friend ReadOnly Property AutoFitExtendLastColumn() As Boolean
        Get
            ' True only for ExtendLastColumn with exactly one allocated column scroll region; with
            ' two regions it is False. ColScrollRegionsAllocated is tested first, so
            ' ColScrollRegions is not read unless regions already exist.
            Return UltraWinGrid.AutoFitStyle.ExtendLastColumn = Me.AutoFitStyle AndAlso Me.ColScrollRegionsAllocated AndAlso 1 = Me.ColScrollRegions.Count
        End Get
    End Property

    Protected Function ShouldSerializeAutoFitStyle() As Boolean
        Return UltraWinGrid.AutoFitStyle.None <> Me.AutoFitStyle
    End Function

    Public Sub ResetAutoFitStyle()
        Me.AutoFitStyle = UltraWinGrid.AutoFitStyle.None
    End Sub


    Friend ReadOnly Property RowConnectorBorderStyle() As UIElementBorderStyle
        Get
            ' The cast keeps the numeric value, so this mapping relies on RowConnectorStyle
            ' members having the same numbers as the UIElementBorderStyle members they stand for.
            ' Inset becomes InsetSoft, Raised becomes RaisedSoft and Default becomes Dotted; other
            ' values pass through unchanged.
            Dim connectorBorderStyle As UIElementBorderStyle = CType(Me._rowConnectorStyle, UIElementBorderStyle)

            Select Case connectorBorderStyle
                Case UIElementBorderStyle.Inset
                    connectorBorderStyle = UIElementBorderStyle.InsetSoft
                Case UIElementBorderStyle.Raised
                    connectorBorderStyle = UIElementBorderStyle.RaisedSoft
                Case UIElementBorderStyle.Default
                    connectorBorderStyle = UIElementBorderStyle.Dotted
            End Select

            Return connectorBorderStyle
        End Get
    End Property

    <LocalizedDescription("LD_UltraGridLayout_P_TabNavigation"), LocalizedCategory("LC_Behavior")> _
    Public Property TabNavigation() As TabNavigation
        Get
            Return Me._tabNavigation
        End Get
        Set(ByVal Value As TabNavigation)
            If Value <> Me._tabNavigation Then
                If Not [Enum].IsDefined(GetType(TabNavigation), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_169"))
                End If

                Me._tabNavigation = Value

                MyBase.NotifyPropChange(PropertyIds.TabNavigation, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeTabNavigation() As Boolean
        ' NextCell is the default shared with ResetTabNavigation.
        Return Me._tabNavigation <> TabNavigation.NextCell
    End Function

    Public Sub ResetTabNavigation()
        Me.TabNavigation = TabNavigation.NextCell
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_BorderStyleCaption"), LocalizedCategory("LC_Display")> _
    Public Property BorderStyleCaption() As UIElementBorderStyle
        Get
            Return Me._borderStyleCaption
        End Get
        Set(ByVal Value As UIElementBorderStyle)
            If Value <> Me._borderStyleCaption Then
                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_170"))
                End If

                Me._borderStyleCaption = Value

                MyBase.NotifyPropChange(PropertyIds.BorderStyleCaption, Nothing)
            End If
        End Set
    End Property

    Friend ReadOnly Property BorderStyleCaptionResolved() As UIElementBorderStyle
        Get
            ' An explicit caption style wins; Default falls back to BorderStyleHeaderDefault.
            If Me.ShouldSerializeBorderStyleCaption() Then
                Return Me.BorderStyleCaption
            Else
                Return Me.BorderStyleHeaderDefault
            End If
        End Get
    End Property

    Protected Function ShouldSerializeBorderStyleCaption() As Boolean
        Return Me._borderStyleCaption <> UIElementBorderStyle.Default
    End Function

    Public Sub ResetBorderStyleCaption()
        Me.BorderStyleCaption = UIElementBorderStyle.Default
    End Sub


    Friend ReadOnly Property ScrollbarsResolved() As Scrollbars
        Get
            ' Only a hosted, non-design-time grid set to Automatic with a drop-down host gets a
            ' derived value. For example, horizontal only gives Horizontal, both flags give Both,
            ' and neither gives None. In every other case, including design mode, the stored value
            ' is returned, so Automatic can come back unchanged.
            If Not Me._grid Is Nothing AndAlso Not Me._grid.DesignMode AndAlso Me._scrollbars = UltraWinGrid.Scrollbars.Automatic Then
                Dim dropDown As UltraDropDownBase = TryCast(Me._grid, UltraDropDownBase)

                If Not dropDown Is Nothing Then

                    If dropDown.IncludeHorizontalScrollbar Then
                        If dropDown.IncludeVerticalScrollbar Then
                            Return UltraWinGrid.Scrollbars.Both
                        End If

                        Return UltraWinGrid.Scrollbars.Horizontal
                    End If

                    If dropDown.IncludeVerticalScrollbar Then
                        Return UltraWinGrid.Scrollbars.Vertical
                    End If

                    Return UltraWinGrid.Scrollbars.None
                End If
            End If

            Return Me._scrollbars
        End Get
    End Property


    <LocalizedDescription("LD_UltraGridLayout_P_ScrollStyle"), LocalizedCategory("LC_Behavior")> _
    Public Property ScrollStyle() As ScrollStyle
        Get
            Return Me._scrollStyle
        End Get
        Set(ByVal value As ScrollStyle)
            Me._scrollStyle = value
            MyBase.NotifyPropChange(PropertyIds.ScrollStyle)
        End Set
    End Property

    Protected Function ShouldSerializeScrollStyle() As Boolean
        ' Deferred is the default shared with ResetScrollStyle.
        Return UltraWinGrid.ScrollStyle.Deferred <> Me._scrollStyle
    End Function

    Public Sub ResetScrollStyle()
        Me.ScrollStyle = UltraWinGrid.ScrollStyle.Deferred
    End Sub

    <LocalizedDescription("LDR_UltraGridLayout_P_ScrollBounds"), LocalizedCategory("LC_Behavior")> _
    Public Property [ScrollBounds]() As ScrollBounds
        Get
            Return Me._scrollBounds
        End Get
        Set(ByVal Value As ScrollBounds)

            ' Returning early on an unchanged value skips the version bump, the element
            ' invalidation and the notification.
            If Me._scrollBounds = Value Then Return
            If Not [Enum].IsDefined(GetType(ScrollBounds), Value) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException("ScrollBounds", CInt(Value), GetType(ScrollBounds))
            End If
            Me._scrollBounds = Value
            ' The version bump comes before invalidation so that a refresh triggered by
            ' DirtyGridElement sees the new bounds.
            Me.BumpGrandVerifyVersion()

            ' A disposed layout skips invalidation but still raises the change notification.
            If Not MyBase.Disposed Then
                Me.DirtyGridElement(True)
            End If

            MyBase.NotifyPropChange(PropertyIds.ScrollBounds)
        End Set
    End Property
    Friend ReadOnly Property ScrollBoundsResolved() As ScrollBounds
        Get
            Dim scrollBoundsLocal As ScrollBounds = Me.ScrollBounds
            ' Reads the _rows field, not Rows, so resolving never creates the root collection.
            ' When fixed rows exist, any setting is forced to ScrollToFill; for example,
            ' ScrollToLastItem resolves to ScrollToFill.
            If scrollBoundsLocal <> ScrollBounds.ScrollToFill AndAlso Not Me._rows Is Nothing AndAlso Me._rows.HasFixedRows(False) Then
                scrollBoundsLocal = ScrollBounds.ScrollToFill
            End If
            Return scrollBoundsLocal
        End Get
    End Property
    Protected Function ShouldSerializeScrollBounds() As Boolean
        Return Not Me._scrollBounds = ScrollBounds.ScrollToLastItem
    End Function
    Public Sub ResetScrollBounds()
        Me.ScrollBounds = ScrollBounds.ScrollToLastItem
    End Sub

    ''' <summary>
    ''' Asks each existing row scroll region to fill itself; does nothing before the row scroll
    ''' regions are allocated.
    ''' </summary>
    Friend Sub EnsureScrollRegionsFilled()
        If Not Me._rowScrollRegions Is Nothing Then
            For i As Integer = 0 To Me._rowScrollRegions.Count - 1
                Me._rowScrollRegions(i).EnsureScrollRegionFilled()
            Next
        End If
    End Sub


#End Region 'Layout Properties

#Region "Appearance properties"

    ''' <summary>
    ''' The appearance lives in the layout's appearance slots under
    ''' LayoutAppearanceIndex.SplitterBarHorizontalAppearance. The getter, setter, ShouldSerialize
    ''' and Reset methods all use that same index.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
     LocalizedDescription("LDR_UltraGridLayout_P_SplitterBarHorizontalAppearance"), _
     LocalizedCategory("LC_Appearance")> _
    Public Property SplitterBarHorizontalAppearance() As AppearanceBase
        Get
            Return Me.GetAppearance(LayoutAppearanceIndex.SplitterBarHorizontalAppearance)
        End Get
        Set(ByVal Value As AppearanceBase)
            Me.SetAppearance(LayoutAppearanceIndex.SplitterBarHorizontalAppearance, Value)
        End Set
    End Property

    Protected Function ShouldSerializeSplitterBarHorizontalAppearance() As Boolean
        Return Me.ShouldSerializeAppearance(LayoutAppearanceIndex.SplitterBarHorizontalAppearance)
    End Function

    Public Sub ResetSplitterBarHorizontalAppearance()
        Me.ResetAppearance(LayoutAppearanceIndex.SplitterBarHorizontalAppearance)
    End Sub

    ''' <summary>
    ''' Same slot pattern as the horizontal splitter bar, with its own index, so the two appearances
    ''' are independent.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    LocalizedDescription("LDR_UltraGridLayout_P_SplitterBarVerticalAppearance"), _
    LocalizedCategory("LC_Appearance")> _
    Public Property SplitterBarVerticalAppearance() As AppearanceBase
        Get
            Return Me.GetAppearance(LayoutAppearanceIndex.SplitterBarVerticalAppearance)
        End Get
        Set(ByVal Value As AppearanceBase)
            Me.SetAppearance(LayoutAppearanceIndex.SplitterBarVerticalAppearance, Value)
        End Set
    End Property

    Protected Function ShouldSerializeSplitterBarVerticalAppearance() As Boolean
        Return Me.ShouldSerializeAppearance(LayoutAppearanceIndex.SplitterBarVerticalAppearance)
    End Function

    Public Sub ResetSplitterBarVerticalAppearance()
        Me.ResetAppearance(LayoutAppearanceIndex.SplitterBarVerticalAppearance)
    End Sub

#End Region 'Appearance properties

#Region "Scrollbars properties"

    <LocalizedDescription("LD_UltraGridLayout_P_Scrollbars"), LocalizedCategory("LC_Behavior")> _
    Public Property Scrollbars() As Scrollbars
        Get
            Return Me._scrollbars
        End Get
        Set(ByVal Value As Scrollbars)
            If Value <> Me._scrollbars Then
                ' Validation runs only for a changed value, so assigning the current value never
                ' throws.
                If Not [Enum].IsDefined(GetType(Scrollbars), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_171"))
                End If

                Me._scrollbars = Value
                MyBase.NotifyPropChange(PropertyIds.Scrollbars, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeScrollbars() As Boolean
        Return Me._scrollbars <> Scrollbars.Automatic
    End Function

    Public Sub ResetScrollbars()
        Me.Scrollbars = Scrollbars.Automatic
    End Sub

#End Region

#Region "View Style Properties"

    ''' <summary>
    ''' Dropping the cache first means anything reading ViewStyleImpl during the notification below
    ''' gets an object rebuilt from the new settings. The four version bumps cover verification,
    ''' scrollable row count, row filters and fixed rows collections, and they always run whether or
    ''' not group-by is affected.
    ''' </summary>
    Protected Sub ClearViewStyle(ByVal groupByAffected As Boolean)

        Me._viewStyleImpl = Nothing

        If groupByAffected AndAlso Not Me._bands Is Nothing Then
            For i As Integer = 0 To Me._bands.Count - 1
                ' The conditions short-circuit in order: SortedColumns is only read if
                ' HasSortedColumns is True, and index 0 is only read if the count is above zero.
                ' Only bands whose first sorted column is a group-by column get their hierarchy
                ' version bumped.
                Dim hasGroupByColumns As Boolean = _
                    Me._bands(i).HasSortedColumns AndAlso _
                    Me._bands(i).SortedColumns.Count > 0 AndAlso _
                    Me._bands(i).SortedColumns(0).InternalGetIsGroupByColumn()

                ' Bump the band's groupByHierarchyVersion member.  This is
                ' the signal to the band's Columns that they need to go verify
                ' their GroupByColumnNumber members the next time they access
                ' The property.
                If hasGroupByColumns Then
                    Me._bands(i).BumpGroupByHierarchyVersion()
                End If
            Next

        End If

        Me.BumpGrandVerifyVersion()
        Me.BumpScrollableRowCountVersion()
        Me.BumpRowFiltersVersion()
        Me.BumpFixedRowsCollectionsVersion()

        MyBase.NotifyPropChange(PropertyIds.ViewStyle)
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_ViewStyle"), LocalizedCategory("LC_Display")> _
    Public Property ViewStyle() As ViewStyle
        Get
            Return Me._viewStyle
        End Get
        Set(ByVal Value As ViewStyle)
            If Value <> Me._viewStyle Then
                If Not [Enum].IsDefined(GetType(ViewStyle), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_172"))
                End If

                ' The verify version is bumped before the host check, so it increases even when
                ' the grid is not an UltraGrid.
                Me.BumpGrandVerifyVersion()

                Dim gridAsUltra As UltraGrid = TryCast(Me._grid, UltraGrid)

                ' if no grid or the grid is not an ultragrid then
                ' just set this value and return. For simulated grids the view style
                ' will get applied in the simulation code
                '
                If gridAsUltra Is Nothing Then
                    ' Without an UltraGrid host, the value is stored without calling
                    ' ClearViewStyle, so any cached ViewStyleImpl is kept.
                    Me._viewStyle = Value
                    Return
                End If

                ' Changing the view style while an InitializeRow event is being handled is refused
                ' with NotSupportedException.
                If gridAsUltra.EventManager.InProgress(GridEventIds.InitializeRow) Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_173"))
                End If

                ' Switching to SingleBand on the display layout first moves the active row to its
                ' band-0 ancestor, because a child row cannot stay active in a single-band view.
                If ViewStyle.SingleBand = Value AndAlso Me.IsDisplayLayout Then

                    Dim activeRow As UltraGridRow = Me.ActiveRow

                    If Not activeRow Is Nothing AndAlso Not activeRow.ParentRow Is Nothing Then

                        Dim catBand_0_Row As UltraGridRow = Me.ActiveRow.GetBand_0_Row()

                        Me._grid.ActiveRow = catBand_0_Row

                        ' If the grid ends up with some other, non-Nothing active row (for
                        ' example, when the activation is cancelled and the child stays active),
                        ' the setter returns and the view style is left unchanged. If the active
                        ' row became Nothing, the change goes ahead.
                        If catBand_0_Row IsNot Me._grid.ActiveRow AndAlso Not Me._grid.ActiveRow Is Nothing Then
                            Return
                        End If
                    End If
                End If

                Me._viewStyle = Value

                ' False because a ViewStyle change leaves the band arrangement and group-by state
                ' alone.
                Me.ClearViewStyle(False)

            End If
        End Set
    End Property

    Protected Function ShouldSerializeViewStyle() As Boolean
        Return Me._viewStyle <> ViewStyle.MultiBand
    End Function

    Public Sub ResetViewStyle()
        Me.ViewStyle = ViewStyle.MultiBand
    End Sub

    <LocalizedDescription("LD_UltraGridLayout_P_ViewStyleBand"), LocalizedCategory("LC_Display")> _
    Public Property ViewStyleBand() As ViewStyleBand
        Get
            Return Me._viewStyleBand
        End Get

        Set(ByVal Value As ViewStyleBand)
            ' Unlike ViewStyle, this setter needs no UltraGrid host; it always stores the value
            ' and clears the cache, checking the InitializeRow restriction only when hosted.
            If Value = Me._viewStyleBand Then Return

            If Not [Enum].IsDefined(GetType(ViewStyleBand), Value) Then
                Throw New ArgumentException(SR.GetString("LE_NotSupportedException_175"))
            End If

            Dim gridAsUltra As UltraGrid = TryCast(Me._grid, UltraGrid)

            If Not gridAsUltra Is Nothing Then
                If gridAsUltra.EventManager.InProgress(GridEventIds.InitializeRow) Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_173"))
                End If
            End If

            ' True when moving into or out of OutlookGroupBy; for example, Vertical to
            ' OutlookGroupBy is True and Horizontal to Vertical is False.
            Dim groupByAffected As Boolean = ViewStyleBand.OutlookGroupBy = Value OrElse _
                ViewStyleBand.OutlookGroupBy = Me._viewStyleBand

            Me._viewStyleBand = Value
            Me.ClearViewStyle(groupByAffected)

            ' ClearViewStyle has already notified ViewStyle, so each change raises two
            ' notifications: ViewStyle first, then ViewStyleBand.
            MyBase.NotifyPropChange(PropertyIds.ViewStyleBand)
        End Set
    End Property

    Friend ReadOnly Property BandCardViewVersion() As Integer
        Get
            Return Me._bandCardViewVersion
        End Get
    End Property

    Friend Sub BumpBandCardViewVersion()
        Me._bandCardViewVersion += 1
    End Sub

    Protected Function ShouldSerializeViewStyleBand() As Boolean
        ' Vertical is the default shared with ResetViewStyleBand.
        Return Me._viewStyleBand <> ViewStyleBand.Vertical
    End Function

    Public Sub ResetViewStyleBand()
        Me.ViewStyleBand = ViewStyleBand.Vertical
    End Sub



#End Region 'View Style Properties

End Class
