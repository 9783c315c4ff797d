#Region "Imports"

Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.Layout

#End Region ' Imports


Partial Public Class UltraGridColumn

#Region "SortIndicator Property"

    ''' <summary>
    ''' Determines if and how the column header should display sort direction.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_SortIndicator")> _
    <LocalizedCategory("LC_Behavior")> _
    Public Property SortIndicator() As SortIndicator
        Get
            Return Me._sortIndicator
        End Get
        Set(ByVal Value As SortIndicator)
            If Not [Enum].IsDefined(GetType(SortIndicator), Value) Then
                Throw New ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_85"))
            End If

            If Not Me.Layout Is Nothing Then
                Me.Layout.BumpGrandVerifyVersion()
            End If

            If Not Me.Band Is Nothing Then
                ' If it's group-by column, then do the stuff that resets and then sets
                ' IsSortedAscending and IsSortedDescending props of the group-by hierarchies.
                '
                If (Me.IsGroupByColumn AndAlso (Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Value OrElse Infragistics.Win.UltraWinGrid.SortIndicator.Descending = Value)) Then
                    Me.InternalSetSortIndicator(Value)
                    Me.Band.SortedColumns.OnSortChanged()
                Else
                    Me.Band.SetSortedColumn(Me, Value, False, Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle = Me.Band.HeaderClickActionResolved)
                End If
            Else
                ' Without a band, only Disabled is stored. Ascending, Descending and None are
                ' ignored until the column belongs to a band.
                If Me._sortIndicator <> Value AndAlso _
                    Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Value Then
                    Me._sortIndicator = Value
                End If
            End If
        End Set
    End Property


    ' Added InternalSetSortIndicator and the related methods.
    '
    Friend Sub InternalSetSortIndicator(ByVal sortIdicator As SortIndicator)
        If Not System.Enum.IsDefined(GetType(SortIndicator), sortIdicator) Then
            Throw New ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_85"))
        End If

        ' Setting the same value does nothing: no version bumps and no notification.
        If Me._sortIndicator <> sortIdicator Then
            Me._sortIndicator = sortIdicator

            ' A band with sorted columns gets a new sort version. Otherwise only the layout's
            ' verify version changes.
            If Me.Band.HasSortedColumns Then
                Me.Band.SortedColumns.BumpSortVersion()
            ElseIf Not Me.Layout Is Nothing Then
                Me.Layout.BumpGrandVerifyVersion()
            End If

            ' The header height version is bumped on every change, because the indicator can
            ' affect header height.
            If Not Me.Layout Is Nothing Then
                Me.Layout.BumpColumnHeaderHeightVersionNumber()
            End If

            Me.NotifyPropChange(PropertyIds.SortIndicator)
        End If
    End Sub

    ''' <summary>
    ''' Used by the designer serailizer to determine whether to serialize the SortIndicator property.
    ''' </summary>
    ''' <returns>True if the property should be serialized. False if the property should not be serialized.</returns>
    Protected Function ShouldSerializeSortIndicator() As Boolean
        ' Only Disabled is persisted, which matches the one value the setter accepts before a
        ' band exists.
        If Me.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled Then
            Return True
        End If

        Return False
    End Function

    ' Added following method private ShouldSerializeSortIndicatorInternal. We
    ' need to import that into the OwnerDraw sample using assembly editor. Just
    ' commenting it out creates an error.
    ' 
    Private Function ShouldSerializeSortIndicatorInternal() As Boolean
        Return Me._sortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None
    End Function


    ''' <summary>
    ''' Used by the designer serailizer to reset the SortIndicator property.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetSortIndicator()
        ' This sets None without going through Band.SetSortedColumn. It needs a band, since
        ' InternalSetSortIndicator reads Band.HasSortedColumns.
        Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.None)
    End Sub

#End Region ' SortIndicator Property

#Region "Style Property"

    ''' <summary>
    ''' Returns or sets a value that determines the interface for the column.
    ''' </summary>
    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LD_AppearanceCache_P_Style")> _
    Public Property Style() As ColumnStyle
        Get
            Return Me._style
        End Get

        Set(ByVal Value As ColumnStyle)

            If Not [Enum].IsDefined(GetType(ColumnStyle), Value) Then
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_86"))
            End If

            If Me._style <> Value Then
                If ColumnStyle.CheckBox = Value OrElse _
                    ColumnStyle.TriStateCheckBox = Value Then
                    ' Checkbox styles are rejected when the layout's check editor cannot
                    ' render DataType. Without a band or layout the check is skipped.
                    If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing AndAlso _
                        Not CType(Me.Band.Layout.CheckEditor, EmbeddableEditorBase).CanRenderType(Me.DataType) Then
                        Throw New ArgumentException(Infragistics.Shared.SR.GetString("LER_ArgumentException_10"))
                    End If
                End If

                Me._style = Value

                ' The default editor depends on the style, so it is rebuilt after each change.
                Me.DirtyDefaultEditor()

                Me.NotifyPropChange(PropertyIds.Style, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used by the designer serailizer to determine whether to serialize the Style property.
    ''' </summary>
    ''' <returns>True if the property should be serialized. False if the property should not be serialized.</returns>
    Protected Function ShouldSerializeStyle() As Boolean
        Return Me._style <> ColumnStyle.Default
    End Function

    ''' <summary>
    ''' Used by the designer serailizer to reset the Style property.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetStyle()
        Me.Style = ColumnStyle.Default
    End Sub

#End Region ' Style Property

#Region "TabStop Property"

    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LD_AppearanceCache_P_TabStop")> _
    Public Overloads Property TabStop() As Boolean
        Get
            Return Me._tabStop
        End Get

        Set(ByVal Value As Boolean)
            If Me._tabStop <> Value Then
                Me._tabStop = Value
                Me.NotifyPropChange(PropertyIds.TabStop, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeTabStop() As Boolean
        Dim defaultVal As Boolean = True
        Return Me._tabStop <> defaultVal
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetTabStop()
        Me.TabStop = True
    End Sub

#End Region ' TabStop Property

#Region "VertScrollBar Property"

    ''' <summary>
    ''' Indicates whether to show the vertical scroll bar when the combo is dropped down. Default is false.
    ''' </summary>
    <LocalizedCategory("LC_Appearance")> _
    <LocalizedDescription("LD_AppearanceCache_P_VertScrollBar")> _
    Public Overloads Property VertScrollBar() As Boolean
        Get
            Return Me._vertScrollBar
        End Get

        Set(ByVal Value As Boolean)
            If Me._vertScrollBar <> Value Then
                Me._vertScrollBar = Value
                Me.NotifyPropChange(PropertyIds.VertScrollBar, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeVertScrollBar() As Boolean
        Return Me._vertScrollBar
    End Function

    ''' <summary>
    ''' Used by the designer serailizer to reset the VertScrollBar property.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetVertScrollBar()
        Me.VertScrollBar = False
    End Sub

#End Region ' VertScrollBar Property

#Region "MinWidth, MaxWidth Properties"

    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LD_AppearanceCache_P_MinWidth")> _
    Public Overloads Property MinWidth() As Integer
        Get
            Return Me.GetMinWidth()
        End Get

        Set(ByVal Value As Integer)
            If Me._minWidth <> Value Then

                ' A MaxWidth of 0 means no maximum, so any minimum is accepted.
                If Value > Me.MaxWidth AndAlso Me.MaxWidth <> 0 Then
                    Throw New ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_86"))
                End If

                ' _minWidth is stored before the Width change so the new minimum is already in
                ' effect. An unset (0) _width leaves the group to recalculate widths instead.
                If Me.Width < Value Then

                    Me._minWidth = Value

                    If Me._width > 0 AndAlso Me._width < Me._minWidth Then
                        Me.Width = Me._minWidth
                    Else
                        If Not Me.Group Is Nothing Then
                            Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                        End If
                    End If

                    ' Width limits change how linked columns can be sized, so the synchronized
                    ' column lists are rebuilt.
                    If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                        Me.Band.Layout.SynchronizedColListsDirty = True
                        Me.Band.Layout.DirtyGridElement()
                    End If
                End If

                ' This assignment also covers the case where the width already met the new
                ' minimum.
                Me._minWidth = Value
                Me.NotifyPropChange(PropertyIds.MinWidth, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMinWidth() As Boolean
        Return Me._minWidth <> 0
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMinWidth()
        Me.MinWidth = 0
    End Sub


    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LD_AppearanceCache_P_MaxWidth")> _
    Public Overloads Property MaxWidth() As Integer
        Get
            Return Me._maxWidth
        End Get

        Set(ByVal Value As Integer)
            If Me._maxWidth <> Value Then

                ' 0 clears the maximum and skips the MinWidth check.
                If Value <> 0 AndAlso Value < Me.MinWidth Then
                    Throw New ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_87"))
                End If

                ' The current width is shrunk only for a positive maximum that is below it.
                ' Example: width 200 with a new MaxWidth of 150 gives 150.
                If Me.Width > Value AndAlso Value > 0 Then

                    Me._maxWidth = Value

                    If Me._width > 0 AndAlso Me._width > Me._maxWidth Then
                        Me.Width = Me._maxWidth
                    Else
                        If Not Me.Group Is Nothing Then
                            Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                        End If
                    End If

                    If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                        Me.Band.Layout.SynchronizedColListsDirty = True
                        Me.Band.Layout.DirtyGridElement()
                    End If
                End If

                Me._maxWidth = Value
                Me.NotifyPropChange(PropertyIds.MaxWidth, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMaxWidth() As Boolean
        Return Me._maxWidth <> 0
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaxWidth()
        Me.MaxWidth = 0
    End Sub

#End Region ' MinWidth, MaxWidth Properties

#Region "CellMultiLine Property"

    ''' <summary>
    ''' Gets or sets a value that determines if the cells in the specified column allow multiline cells where the text takes up more than one line.
    ''' </summary>
    ''' <value>
    ''' <p class="body">A Property having a data type of <see cref="Infragistics.Win.DefaultableBoolean.True"/> to enable multiline cells in the column; 
    ''' otherwise a Boolean value of False. The default value of this property is the value of the Override.CellMultiline property.</p>
    ''' </value>
    ''' <seealso cref="CellMultiLineResolved"/>
    ''' <seealso cref="Infragistics.Win.UltraWinGrid.Override.CellMultiLine"/>
    ''' <seealso cref="Infragistics.Win.DefaultableBoolean"/>
    ''' <seealso cref="ActivationResolved"/>
    <LocalizedDescription("LD_AppearanceCache_P_CellMultiLine")> _
    <LocalizedCategory("LC_Behavior")> _
    Public Overloads Property CellMultiLine() As DefaultableBoolean
        Get
            Return Me._cellMultiLine
        End Get

        Set(ByVal Value As DefaultableBoolean)
            If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_88"))
            End If

            If Me._cellMultiLine <> Value Then
                Me._cellMultiLine = Value

                Me.NotifyPropChange(PropertyIds.CellMultiLine, Nothing)
            End If
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Browsable(False)> _
    Public ReadOnly Property CellMultiLineResolved() As DefaultableBoolean
        Get
            ' Default defers to the band's resolved value.
            If DefaultableBoolean.Default = Me._cellMultiLine Then
                Return Me._band.CellMultiLineResolved
            End If
            Return Me._cellMultiLine
        End Get
    End Property

    Protected Function ShouldSerializeCellMultiLine() As Boolean
        Return Me._cellMultiLine <> DefaultableBoolean.Default
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetCellMultiLine()
        Me.CellMultiLine = DefaultableBoolean.Default
    End Sub

#End Region ' CellMultiLine Property

    ' Override this method and make sure not to lose the reference to the property change
    ' info object. If you lose it, then we won't be able to correctly bump the grid verify
    ' and other version numbers.
    '
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Nothing is forwarded while the column has no layout.
        If Not Me.Layout Is Nothing Then
            If propChange.Source Is Me.Header Then
                ' An appearance change on the header invalidates the band's cached header font
                ' heights and this column's font cache.
                If Not propChange.FindPropId(CType(4, Infragistics.Win.AppearancePropIds)) Is Nothing Then
                    Me._band.ClearCachedHeaderFontHeights()
                    Me.ClearFontCache()
                ElseIf TypeOf propChange.PropId Is PropertyIds Then
                    Select Case DirectCast(propChange.PropId, PropertyIds)
                        ' UseFixedHeaders needs no local work. It is still forwarded below as
                        ' a Header change.
                        Case PropertyIds.UseFixedHeaders

                        Case PropertyIds.Caption
                            Me.ClearFontCache()
                        ' These change which columns are synchronized and the column scroll
                        ' region metrics.
                        Case PropertyIds.Fixed, PropertyIds.ExclusiveColScrollRegion, PropertyIds.FixedHeaderIndicator
                            If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                                Me.Band.Layout.SynchronizedColListsDirty = True
                                Me._band.Layout.GetColScrollRegions(False).DirtyMetrics()
                            End If
                    End Select
                End If

                Me.NotifyPropChange(PropertyIds.Header, propChange)
            ElseIf propChange.Source Is Me.ValueList Then
                Me.NotifyPropChange(PropertyIds.ValueList, propChange)
            ElseIf Me.HasCellAppearance AndAlso propChange.Source Is Me.cellAppearanceHolder.RootAppearance Then
                ' Each branch tests its Has flag first, so the holder is only read when it
                ' exists.
                Me.Layout.BumpCellChildElementsCacheVersion()
                Me._band.ClearCachedHeaderFontHeights()
                Me.ClearFontCache()
                Me.NotifyPropChange(PropertyIds.CellAppearance, propChange)
            ElseIf Me.HasCellButtonAppearance AndAlso propChange.Source Is Me.cellButtonAppearanceHolder.RootAppearance Then
                Me.Layout.BumpCellChildElementsCacheVersion()
                Me.NotifyPropChange(PropertyIds.CellButtonAppearance, propChange)
            ElseIf Me.HasMaskLiteralsAppearance AndAlso propChange.Source Is Me.maskLiteralsAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance, propChange)
            ElseIf Me.HasRowLayoutColumnInfo AndAlso propChange.Source Is Me.RowLayoutColumnInfo Then
                If Not Me.Band Is Nothing Then
                    Me.Band.DirtyRowLayoutCachedInfo()
                End If
                Me.NotifyPropChange(PropertyIds.RowLayoutColumnInfo, propChange)
            ElseIf Me.HasMergedCellAppearance AndAlso propChange.Source Is Me.mergedCellAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)
                Me.NotifyPropChange(PropertyIds.MergedCellAppearance, propChange)
            ElseIf Me.HasFormulaErrorAppearance AndAlso propChange.Source Is Me.formulaErrorAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)
                Me.NotifyPropChange(PropertyIds.FormulaErrorAppearance, propChange)
            ElseIf Me.HasFilterCellAppearance AndAlso propChange.Source Is Me.filterCellAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)
                Me.NotifyPropChange(PropertyIds.FilterCellAppearance, propChange)
            ElseIf Me.HasFilterOperatorAppearance AndAlso propChange.Source Is Me.filterOperatorAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)
                Me.NotifyPropChange(PropertyIds.FilterOperatorAppearance, propChange)
            End If
        End If
    End Sub

#Region "ResolveAppearance Internal Method"

    Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
        If context.ObjectType Is GetType(HeaderBase) Then
            If Not Me.Header Is Nothing Then
                Me._header.Appearance.MergeData(appData, context.UnresolvedProps)
            End If
        Else
            If Me.HasCellAppearance Then
                Me.cellAppearanceHolder.Appearance.MergeData(appData, context.UnresolvedProps)
            End If
        End If

        ' Once every property is resolved, the band, group and layout are not consulted.
        If AppearancePropFlags.None = context.UnresolvedProps Then Exit Sub

        If context.ObjectType Is GetType(HeaderBase) Then
            Me.Band.ResolveAppearance(appData, context)
            ' Header colours that are still unset fall back to the Control, WindowFrame and
            ' WindowText system colours.
            Me.Band.Layout.ResolveColors(appData, context, SystemColors.Control, SystemColors.WindowFrame, SystemColors.WindowText, _
                     False)
            Exit Sub
        End If

        ' Outside a group, the band fills cell properties only for a cell-only context. Other
        ' properties are left unresolved for the caller.
        If Not Me.Group Is Nothing Then
            Me.Group.ResolveAppearance(appData, context)
        ElseIf context.ObjectType Is GetType(UltraGridCell) AndAlso _
                AppearancePropFlags.None <> context.UnresolvedProps AndAlso _
                context.IsCellOnly Then
            Me.Band.ResolveAppearance(appData, context)
            Return
        End If
    End Sub

#End Region


#Region "Layout"

    ''' <summary>
    ''' Retrieves the associated <see cref="UltraGridLayout"/> object. <b>Layout</b> property is read only and can be used to get to the <see cref="UltraGridLayout"/> object which contains appearance objects, headers and other properties. <b>Layout</b> object, in turn provides access to various UI element objects as well.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            ' A column that is not in a band has no layout.
            If Not Me._band Is Nothing Then
                Return Me._band.Layout
            End If

            Return Nothing
        End Get
    End Property

#End Region ' Layout

#Region "GetStyleResolved Internal Method"

    'When given a row pointer, we will return the style
    'in use by a cell
    '
    Friend Function GetStyleResolved(ByVal row As UltraGridRow) As ColumnStyle
        If Not row Is Nothing Then
            Dim cell As UltraGridCell = row.GetCellIfAllocated(Me)

            ' if an actual overide has been setup then
            ' use it instead and bypass all other tests
            If Not cell Is Nothing Then

                ' An explicit cell style overrides everything, including the column style and
                ' data type.
                If ColumnStyle.Default <> cell.Style Then
                    Return cell.Style
                ElseIf Not cell.Editor Is Nothing OrElse _
                       Not cell.EditorControl Is Nothing Then

                    ' Factored out into a method so it can be re-used in a couple of place within this
                    ' method and UltraGridCell.ShouldDrawDropdown.  See comments within UltraGridCell.
                    '
                    Dim hasDropDownList As Boolean = Not Nothing Is cell.ValueList OrElse (Not Nothing Is cell.EditorResolved AndAlso cell.EditorResolved.SupportsDropDown)
                    Dim retVal As ColumnStyle = ColumnStyle.Edit
                    If hasDropDownList Then
                        ' A cell with its own editor resolves to Edit, or to a drop-down style
                        ' when it has a value list or a drop-down editor. DropDownList and
                        ' DropDownValidate from the column are kept; any other column style
                        ' becomes DropDown.
                        retVal = If(ColumnStyle.DropDownList = Me._style OrElse ColumnStyle.DropDownValidate = Me._style, Me._style, ColumnStyle.DropDown)
                    End If
                    Return retVal

                End If


            End If
        End If

        ' Make sure we aren't accessing ColumnStyle.Unset.
        '
        If Me._style > ColumnStyle.Default Then
            ' Check for a possible null row here
            Debug.Assert(Nothing Is row OrElse row.IsDataRow)

            ' If the definding row is not the actual this style
            ' is only valid for data rows (other rows always allow
            ' editing (Value = Edit)
            If row Is Nothing OrElse row.IsDataRow Then
                ' This is reached only for styles ordered above Default. A null row counts as
                ' a data row, and non-data rows fall through to the value list and data type
                ' rules.
                Return Me._style
            End If

        End If

        ' get the value list to use. If a value list was
        ' found set the appropriate flags and call into the
        ' valuelist manager to get the current valuelist object
        Dim list As Infragistics.Win.IValueList
        ' Precedence after explicit styles is value list, then DateTime, then Boolean, then
        ' Edit.
        list = Me.GetValueList(row)

        ' return the appropriate editor style based on the
        ' valuelist's display style
        If Not list Is Nothing Then

            Dim vList As ValueList = TryCast(list, ValueList)

            If Not vList Is Nothing AndAlso CType(5, ValueListDisplayStyle) = vList.DisplayStyle Then
                Return ColumnStyle.DropDownList
            End If

            Return ColumnStyle.DropDown

        End If

        'HasActiveFormula is only true after the grid is initialized and the calculation manager syncs column information. If we have an 
        'unsynced datasource, we want to assume this could contain a UltraGridFormula column in the future and not set the column editor
        'to a checkbox.
        If Not Me.HasActiveFormula AndAlso Me.DataType Is GetType(System.DateTime) Then
            ' The DateTime and Boolean defaults apply only while no formula is active on the
            ' column.
            Return ColumnStyle.DropDownCalendar
        End If

        If Not Me.HasActiveFormula AndAlso Me.DataType Is GetType(Boolean) Then
            Return ColumnStyle.CheckBox
        End If

        Return ColumnStyle.Edit
    End Function

    ''' <summary>
    ''' The band's version is bumped before this column's own counter.
    ''' </summary>
    Friend Sub BumpGroupByHierarchyVersion()
        Me.Band.BumpGroupByHierarchyVersion()
        Me._groupByHierarchyVersion += 1
        If Not Me.Layout Is Nothing Then
            Me.Layout.BumpGrandVerifyVersion()
        End If
    End Sub

    Friend ReadOnly Property GroupByHierarchyVersion() As Integer
        Get
            Return Me._groupByHierarchyVersion
        End Get
    End Property


#End Region ' GetStyleResolved Internal Method

#Region "GetDisplayLevel Internal Method"

    Friend Function GetDisplayLevel() As Integer
        Dim colDisplayLevels As Integer = Me._band.ActualColDisplayLevels

        ' The level is capped at one below the display level count. Example: 3 levels and
        ' Level 5 give 2.
        If colDisplayLevels > 1 Then
            'we must limit our level to the maximum possible display
            'level, ActualDisplayLevels - 1
            'if we have a maximum of 3 display levels then the highest
            'possible display level is 2.
            Return System.Math.Min(Me.Level, colDisplayLevels - 1)
        End If

        ' if there is only one level then it is 0
        Return 0
    End Function

#End Region ' GetDisplayLevel


#Region "FirstItem Internal Property"

    Friend Property FirstItem() As Boolean
        Get
            Return Me.Header.FirstItem
        End Get

        Set(ByVal Value As Boolean)
            Me.Header.FirstItem = Value
        End Set
    End Property

#End Region

#Region "LastItem Internal Property"

    Friend Property LastItem() As Boolean
        Get
            Return Me.Header.LastItem
        End Get

        Set(ByVal Value As Boolean)
            Me.Header.LastItem = Value
        End Set
    End Property

#End Region

#Region "FirstItemInLevel Internal Property"

    Friend Property FirstItemInLevel() As Boolean
        Get
            Return Me._firstItemInLevel
        End Get

        Set(ByVal Value As Boolean)
            Me._firstItemInLevel = Value
        End Set
    End Property

#End Region

#Region "LastItemInLevel Internal Property"

    Friend Property LastItemInLevel() As Boolean
        Get
            Return Me._lastItemInLevel
        End Get

        Set(ByVal Value As Boolean)
            Me._lastItemInLevel = Value
        End Set
    End Property

#End Region

#Region "RelativeOrigin Internal Property"

    Friend Property RelativeOrigin() As Integer
        Get
            Return Me._relativeOrigin
        End Get

        Set(ByVal Value As Integer)
            Me._relativeOrigin = Value
        End Set
    End Property

#End Region

#Region "SetWidthDuringDrag Internal Method"

    Friend Sub SetWidthDuringDrag(ByVal nNewWidth As Integer)
        Me.widthDuringDrag = nNewWidth
    End Sub

    Friend Function GetActualWidth() As Integer
        Return Me.GetActualWidth(False)
    End Function

    Friend Function GetActualWidth(ByVal bIgnoreDraggingWidth As Boolean) As Integer
        ' if the Hidden flag it set then return 0 since
        ' the column is not visible (we ignore any width
        ' set for the hidden property
        If Me.Hidden Then
            Return 0
        End If

        ' Hidden wins over the drag width. A drag width of 0 or less means no drag is in
        ' progress.
        If Me.widthDuringDrag > 0 AndAlso Not bIgnoreDraggingWidth Then
            Return Me.widthDuringDrag
        End If

        Return Me.Width
    End Function

#End Region ' SetWidthDuringDrag Internal Method

#Region "OverallWidth Internal Property"

    ' the overall widith is the width of the actual column
    ' plus the width of the actual group if it exists and
    ' this column if the first in a band/group
    Friend ReadOnly Property OverallWidth() As Integer
        Get
            Dim nWidth As Integer = Me.GetActualWidth(False)

            ' if this column is the first item in a band/group
            ' add in the row selector extent
            If Me.FirstItem Then
                ' The first item also carries the row selector. Example: width 80 with
                ' selector 20 gives 100.
                nWidth += Me._band.RowSelectorExtent
            End If

            ' safeguard from negative and 0 widths
            If nWidth < 1 Then
                ' A hidden column's 0 width stays 0 even when it is first and would get the
                ' selector extent.
                Return 0
            End If

            ' Last in its level inside a group, the column stretches to the group's right
            ' edge. Example: group overall width 300, relative origin 120 gives 180. This
            ' replaces any row selector extent added above.
            If Not Me._group Is Nothing AndAlso Me.LastItemInLevel AndAlso Me._band.LevelCount > 1 Then

                ' If it's last in level and is inside a group then we need the 
                ' width set to fill the last group on the row.  For non-group
                ' cells we will use their normal width

                ' added the group's overall width minus the
                ' relative origin
                ' in case this column is in an upper level column, then its
                ' relative origin will correspond to its position in the
                ' upper level.  For this reason, we need to subtract it out

                nWidth = Me._group.OverallWidth - Me.RelativeOrigin

            End If

            Return nWidth
        End Get
    End Property

#End Region ' OverallWidth Internal Property

#Region "AdjustLevel Internal Method"

    'when we change the band's level count we need to adjust
    'our level to match, because header levels never exceed
    'one less than levelcount
    Friend Sub InternalAdjustLevel(ByVal nLevel As Short)
        Me.Level = nLevel
    End Sub

#End Region ' AdjustLevel Internal Method

#Region "CanInitializeFrom Internal Method"

    Friend Function CanInitializeFrom(ByVal source As UltraGridColumn) As Boolean
        'if this is a different key and bound, then it is not the same column,
        'even if unbound
        If source Is Nothing Then
            Return False
        End If

        ' Keyless unbound columns match only other keyless columns, by unbound position. All
        ' other columns match by key, ignoring case under the current culture.
        If Not Me.IsBound AndAlso (Me.Key Is Nothing OrElse Me.Key.Length = 0) Then
            If Not source.Key Is Nothing AndAlso source.Key.Length <> 0 Then
                Return False
            Else
                Return source.UnboundRelativePosition = Me.UnboundRelativePosition
            End If
        Else
            'determine if this column and source column
            ' have the same unique identifier such that they represent
            ' the same logical column
            '
            If String.Compare(Me.Key, source.Key, True, System.Globalization.CultureInfo.CurrentCulture) = 0 Then

                'if they are, then we are done.
                Return True
            Else
                Return False
            End If
        End If


    End Function

#End Region ' CanInitializeFrom Internal Method

#Region "InternalClone Method"

    Friend Function Clone(ByVal posChanged As PosChanged) As UltraGridColumn

        ' A column that already carries clone data cannot be cloned again.
        If Not Me._cloneData Is Nothing Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_89"))
        End If

        ' MemberwiseClone shares reference fields, so the header is cloned separately below.
        Dim col As UltraGridColumn = DirectCast(Me.MemberwiseClone(), UltraGridColumn)

        ' Make sure not to copy the reference to the ownerInfo
        '
        col._editorOwnerInfo = Nothing
        col._filterOperandEditorOwnerInfo = Nothing
        col._filterOperatorEditorOwnerInfo = Nothing

        col._header = Me.Header.Clone()

        ' The cloned header is repointed to the new column.
        col._header.InitColumn(col)

        col._cloneData = New ColumnCloneData()

        col.CloneData.posChanged = posChanged

        Debug.Assert(Nothing Is col.CloneData.clonedFromCol, "Why already set?")
        col.CloneData.clonedFromCol = Me

        ' Width, visible position, group and level are taken from the source at clone time.
        col.CloneData.width = Me.Width

        Debug.Assert(-1 <> Me.Header.VisiblePosition, "Position wasn't set correctly")

        col.CloneData.visiblePosition = Me.Header.VisiblePosition

        'Initialize extended properties for this column
        'so that they will be reinitialized from the layout
        'and band defaults
        '
        'switched to setting this agains it's original reference
        'for faster initialization
        col.CloneData.group = Me.Group

        col.CloneData.level = Me.Level

        Return col

    End Function

#End Region ' InternalClone Method

#Region "IsColumnStyleEditButton Internal Method"

    Friend Function IsColumnStyleEditButton(ByVal row As UltraGridRow) As Boolean
        Return ColumnStyle.EditButton = Me.GetStyleResolved(row)
    End Function

    Friend Function IsColumnStyleButton(ByVal row As UltraGridRow) As Boolean
        Return ColumnStyle.Button = Me.GetStyleResolved(row)
    End Function

#End Region ' IsColumnStyleEditButton Internal Method

#Region "IsCellMultiLine Internal Property"

    ''' <summary>
    ''' This is the Boolean form of CellMultiLineResolved.
    ''' </summary>
    Friend ReadOnly Property IsCellMultiLine() As Boolean
        Get
            If DefaultableBoolean.Default <> Me._cellMultiLine Then
                Return (Me._cellMultiLine = DefaultableBoolean.True)
            End If

            Return Me._band.CellMultiLineResolved = DefaultableBoolean.True
        End Get
    End Property

#End Region ' IsCellMultiLine Internal Property

#Region "CalculateHeaderRect  Internal Method"

    Friend Sub CalculateHeaderRect(ByRef rcHeader As Rectangle, ByRef prcFixedHeaders As Rectangle)

        rcHeader.X = 0
        rcHeader.Y = 0
        rcHeader.Height = Me.Band.GetColumnHeaderHeight()

        ' if this column's header is the last item in a group then use the
        ' groups start origin and width since the column heading must
        ' span multiple columns

        ' when a column is in the last level of a band, still check if se are
        ' within a group
        If ((Not Me.Group Is Nothing) AndAlso Me.LastItemInLevel) Then
            Dim emptyRect As New Rectangle(0, 0, 0, 0)
            Me.Group.CalculateHeaderRect(emptyRect, prcFixedHeaders)
            Dim columnRelativeOrigin As Integer = Me.RelativeOrigin()
            ' The header spans from its own relative origin to the group's right edge.
            ' Example: group header 300 wide, origin 120 gives 180.
            rcHeader.Width = emptyRect.Width - columnRelativeOrigin
        Else
            rcHeader.Width = Me.OverallWidth
        End If

        ' adjust the rect for band/groups that
        ' have multiple displays levels
        Dim levelCount As Short = CShort(Me.Band.LevelCount)

        ' Replaced code because levelcount is a short
        '
        If levelCount > 1 AndAlso Me.Band.GroupsDisplayed AndAlso Me.Band.ColHeadersVisibleResolved Then
            Dim columnLevel As Integer = Me.Level
            ' Y is 0 here, so Bottom equals the full header height. Example: 62 high with 3
            ' levels gives 20 per level.
            Dim heightPerLevel As Integer = rcHeader.Bottom \ levelCount

            rcHeader.Y = heightPerLevel * columnLevel
            ' With those figures, level 1 gets Y 20 and a height of 42, which is then cut to
            ' 20. The last level, 2, gets Y 40 and a height of 22, so it absorbs the division
            ' remainder.
            rcHeader.Height -= heightPerLevel * columnLevel

            ' if we are not in the last level then compress
            ' the height to the height per level
            If columnLevel < levelCount - 1 Then
                rcHeader.Height = heightPerLevel
            End If
        End If

        Me.AlignHeaderInFixedHeaderArea(rcHeader, prcFixedHeaders)

    End Sub

    Private Sub AlignHeaderInFixedHeaderArea(ByRef headerRect As Rectangle, ByRef fixedHeaders As Rectangle)

        ' What we will do in this method is that we will put in the column
        ' header in this header area in the area where the header would appear
        ' if useFixedHeaders is true for band. This consistency maintained
        ' between when UseFixedHeaders is set to different values at different
        ' band levels.
        '
        Dim totalHeaderHeight As Integer = Me.Band.GetTotalHeaderHeight()
        Dim fixedHeadersHeight As Integer = fixedHeaders.Height

        ' A positive Y offset moves the rect by the difference. Example: fixed header area 50
        ' high, total header height 40 gives 10 pixels. A fixed area that is not taller leaves
        ' the rect unchanged.
        If fixedHeadersHeight > totalHeaderHeight Then
            ' If the current header is lower than where it would appear if the Band was
            ' using fixed headers then push the header up by the diff amount.
            '
            headerRect.Offset(0, fixedHeadersHeight - totalHeaderHeight)
        End If
    End Sub

#End Region ' CalculateHeaderRect  Internal Method

#Region "ActivationResolved Internal Property"

    Friend ReadOnly Property ActivationResolved() As Activation
        Get
            Dim grid As UltraGridBase = Me.Band.Layout.Grid
            ' A disabled grid outside design mode gives Disabled. Otherwise the band's
            ' AllowUpdate chooses between AllowEdit and NoEdit.
            Dim cellColumnActivation As Activation = If((CType(grid, Control).Enabled OrElse grid.DesignMode), _
                If(DefaultableBoolean.True = Me.Band.AllowUpdateResolved, _
                Activation.AllowEdit, Activation.NoEdit), _
                Activation.Disabled)

            ' The column's CellActivation and the band-derived value are combined through
            ' GridUtils.MaxActivation.
            Return GridUtils.MaxActivation(Me.CellActivation, cellColumnActivation)
        End Get
    End Property

#End Region ' ActivationResolved Internal Property

#Region "IsWidthFixed Internal Method"

    ''' <summary>
    ''' Design mode never fixes a width. Otherwise hidden columns and the passed fixedColumn are
    ''' always fixed. AllowColSizing.None and LockedWidth fix a width only for mouse sizing.
    ''' </summary>
    Friend Function IsWidthFixed(ByVal byMouse As Boolean, ByVal duringGroupResize As Boolean, ByVal fixedColumn As UltraGridColumn) As Boolean
        ' this is used in column synchronization.  If a column width
        ' is locked then we won't try to change this column's width
        ' in order to show the full width of the columns being
        ' asynchronized
        '
        ' Don't let the band or column's AllowColSizing prevent the column from being
        ' resized in design mode.
        '
        If Not Me.Band.Layout.Grid Is Nothing AndAlso Me.Band.Layout.Grid.DesignMode Then
            Return False
        End If

        If Me.Hidden Then
            Return True
        End If

        If Me Is fixedColumn Then
            Return True
        End If

        If byMouse AndAlso _
           Infragistics.Win.UltraWinGrid.AllowColSizing.None = Me.Band.AllowColSizingResolved Then
            Return True
        End If

        If byMouse Then

            If Not Me.LockedWidth Then
                Return False
            End If

            Return True

        End If

        Return False

    End Function

    Friend Sub GetColumnWidthRange(ByVal byMouse As Boolean, ByVal adjustGroupWidthAlso As Boolean, _
        ByRef minimumWidth As Integer, ByRef maximumWidth As Integer)
        ' if the width is fixed simply return the width
        If Me.IsWidthFixed(byMouse, False, Nothing) Then
            ' A fixed column reports a zero-width range at its current actual width.
            maximumWidth = Me.GetActualWidth()
            minimumWidth = maximumWidth
        Else
            ' the group version of this method (in which adjustGroupWidthAlso is true)
            ' returns true if the group could be adjusted
            ' otherwise it returns false

            If Not Me.Group Is Nothing Then
                ' A grouped column's range comes from the group, which may also change the
                ' group's width when adjustGroupWidthAlso is True.
                Me.Group.GetColumnWidthRange(byMouse, adjustGroupWidthAlso, Me, minimumWidth, maximumWidth)
            Else
                minimumWidth = Me.MinWidthActual
                maximumWidth = Me.MaxWidthActual
            End If
        End If
    End Sub

#End Region ' IsWidthFixed Internal Method

#Region "SynchColsOnWidthChange Method"

    ''' <summary>
    ''' A zero delta does nothing. This column itself is never changed here. Other columns in
    ''' the same band change only when includeSameBandColumns is True.
    ''' </summary>
    Friend Sub SynchColsOnWidthChange(ByVal deltaWidth As Integer, ByVal includeSameBandColumns As Boolean)
        If deltaWidth <> 0 Then
            Dim col As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)

            Do While Not col Is Nothing
                If Me Is col Then
                    ' don't adjust this column
                ElseIf includeSameBandColumns OrElse (Not Me.Band Is col.Band) Then
                    ' Linked columns receive the same delta applied to their actual width.
                    ' They are clamped to MinWidthActual but not to any maximum. Example: 100
                    ' with -30 and a minimum of 80 gives 80.
                    col._width = col.GetActualWidth() + deltaWidth
                    col._width = Math.Max(col._width, col.MinWidthActual)
                    col._hasWidthSet = True
                    ' synchronizedWidth follows the new width only when it was already
                    ' nonzero. 0 marks a column whose width is not under synchronization.
                    If col.synchronizedWidth <> 0 Then
                        col.synchronizedWidth = col._width
                    End If
                End If

                col = col.GetSynchronizedCol(NavigateType.Next)
            Loop

        End If
    End Sub

#End Region ' SynchColsOnWidthChange Method

#Region "Origin Internal property"

    ' This is used to sync layout column coordinates with
    ' ui element positions
    Friend ReadOnly Property Origin() As Integer
        Get

            ' Origin is equal to the relative origin adjusted
            ' by the row selector extent
            Dim nSelectorExtent As Integer = 0
            If Me.Header.FirstItem Then
                nSelectorExtent = Me.Header.Band.RowSelectorExtent
            End If

            ' When the header is first, the row selector extent is subtracted so the origin
            ' lines up with the cell area.
            Return Me._header.Origin - nSelectorExtent

        End Get
    End Property

#End Region ' Origin Internal property

#Region "Synchronize Internal Method"

    Friend Sub Synchronize()
        Debug.Assert(Not Me.Hidden, "An attempt is being made to size a hidden column")

        ' only synchronize non zero length columns that haven't been synchronized yet
        If Me.isSynchronized OrElse Me.Hidden Then
            Return
        End If

        ' Origin adjustment runs even for a column with no links, so a lone column is still
        ' placed and marked synchronized.
        Me.AdjustOriginDuringColSynch()

        ' if neither reference is set then return
        If Me.NextLinkedListItem Is Nothing AndAlso Me.PrevLinkedListItem Is Nothing Then
            Return
        End If

        Dim minRight As Integer
        Dim maxRight As Integer
        Dim leftMostMax As Integer

        ' The names differ from the callee's: minRight receives rightMostCurr, maxRight
        ' receives rightMostMin.
        Me.GetSynchedColsRightCoordRange(minRight, maxRight, leftMostMax)

        Dim curCol As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)
        ' minRight receives the largest current right edge, maxRight the largest right edge
        ' any column can shrink to, and leftMostMax the smallest right edge any column can
        ' grow to (0 when none is capped). The target starts at the current widest edge.
        Dim right As Integer = minRight
        ' The cap applies only when some column limits its maximum, so 0 here means no limit,
        ' not a zero edge.
        If leftMostMax > 0 Then
            right = Math.Min(right, leftMostMax)
        End If
        ' Minimums are applied after the cap, so when they conflict the minimum wins. Example:
        ' current edges 200 and 220, cap 215, largest minimum edge 210: Min(220, 215) = 215,
        ' then Max(215, 210) = 215.
        right = Math.Max(right, maxRight)

        Dim endRight As Integer
        Do While Not curCol Is Nothing

            endRight = curCol.Header.OverallOrigin + curCol.Header.Extent

            ' Each linked column moves its right edge onto the shared target. A column ending
            ' at 200 with target 215 gets +15; one ending at 220 gets -5.
            curCol.AdjustWidthDuringColSynch(right - endRight)

            curCol = curCol.GetSynchronizedCol(NavigateType.Next)

        Loop

    End Sub

#End Region ' Synchronize Internal Method

#Region "AdjustOriginDuringColSynch Internal Method"

    Friend Sub AdjustOriginDuringColSynch()
        ' The flag is set before the earlier headers are synchronized, so any nested
        ' Synchronize that reaches this column returns at once instead of recursing.
        Me.isSynchronized = True
        Dim orderedHeaders As HeadersCollection = Me.Band.OrderedHeaders

        Debug.Assert(Not orderedHeaders Is Nothing, "No Ordered headers collection")


        If Not orderedHeaders Is Nothing Then

            ' loop until this header is reached
            ' note - none of the following calls to Synchronize will cause the
            ' selection to change
            '
            Dim j As Integer = 0
            ' Every visible header ordered before this column, or before its group, is
            ' synchronized first, because this column's origin depends on theirs.
            Do While j < orderedHeaders.Count

                Dim currentHeader As HeaderBase = orderedHeaders(j)

                'Headers which are hidden do not have their origins set
                'properly and thus affect the subsequent columns
                If Not currentHeader.Hidden Then

                    ' For a grouped column the walk stops at the group's header, not at the
                    ' column's own header.
                    If currentHeader.IsGroup Then

                        If currentHeader Is Me.Group.Header Then
                            Exit Do
                        End If

                    ElseIf currentHeader Is Me.Header Then
                        Exit Do
                    End If

                    currentHeader.Synchronize()
                End If

                j += 1

            Loop
        End If


        ' Grouped columns have their origin set by the group. Columns in an exclusive column
        ' scroll region keep their origin. Others get relative origin plus the band's synch
        ' adjustment.
        Dim parentGroup As UltraGridGroup = Me.Group
        'if header belongs to a group then its origin will have been synchronized
        ' from within a group synchronize.
        If Not parentGroup Is Nothing Then
            'The group handles the synchronization
            Return
        End If

        ' Make sure not to let an exclusive column scroll region have
        ' its origin set by band synchonization
        '
        If Me.Header.ExclusiveColScrollRegion Is Nothing Then

            '   this column is unique since it may be shifted in position
            '   due to the relative origins of groups. We will set it
            '   also.
            '
            ' It's necessary to account for the band origin.
            '
            Me._header.SetOrigin(Me._relativeOrigin + Me.Band.OriginAdjustmentDuringColSynch)

        End If
    End Sub

#End Region ' AdjustOriginDuringColSynch Internal Method

#Region "GetResizeRange Internal Method"

    Friend Sub GetResizeRange(ByRef minimumWidth As Integer, ByRef maximumWidth As Integer)
        minimumWidth = Me.MinWidthActual
        maximumWidth = Me.MaxWidthActual

        ' if neither reference is set then return
        If Me.NextLinkedListItem Is Nothing AndAlso Me.PrevLinkedListItem Is Nothing Then
            Return
        End If

        Dim minRight As Integer
        Dim maxRight As Integer
        Dim leftMostMax As Integer
        Me.GetSynchedColsRightCoordRange(minRight, maxRight, leftMostMax)

        Dim currentExtent As Integer = Me.Header.OverallExtent
        Dim endRight As Integer = Me.Header.OverallOrigin + currentExtent

        ' The minimum moves this column's right edge back to the largest minimum edge.
        ' Example: extent 100, right edge 300, maxRight 280 gives 80. endRight is taken before
        ' the pre-row area is removed from the extent.
        If Me.FirstItem AndAlso Me.Group Is Nothing Then
            currentExtent -= Me.Band.PreRowAreaExtent
        End If


        ' calculate the min and max widths
        minimumWidth = currentExtent - (endRight - maxRight)

        ' With a cap at 350 and the same figures, the maximum is 100 + 350 - 300 = 150. It
        ' never drops below the current extent. With no cap it stays MaxWidthActual.
        If leftMostMax > 0 Then
            maximumWidth = currentExtent + leftMostMax - endRight
            maximumWidth = Math.Max(currentExtent, maximumWidth)
        End If
    End Sub

#End Region ' GetResizeRange Internal Method

#Region "GetSynchedColsRightCoordRange Private Method"

    ' this returns the min and max right coords tha the columns to the left can adjust
    ' to and still give all synchronized columns their minimum and maximum widths
    '
    Private Sub GetSynchedColsRightCoordRange(ByRef rightMostCurr As Integer, ByRef rightMostMin As Integer, ByRef leftMostMax As Integer)

        ' get the syncrhonized column in the first, or most exposed position
        Dim currCol As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)

        ' fixed columns are always synchronized over a scrollable synch position
        Dim syncPosition As Integer = Me.Band.GetSyncPosition(Me)

        ' save the right coord of the passed in column
        Dim rightMostCoord As Integer = Me.Header.OverallOrigin
        Dim selOffset As Integer = Me.Header.RowSelectorExtent
        rightMostCoord = rightMostCoord + selOffset
        ' rightMostCurr starts at this column's own right edge, which is header origin plus
        ' row selector extent plus extent.
        rightMostCurr = rightMostCoord + Me.Extent

        Dim checkMaximum As Boolean = False
        ' If the column is locked width, simply use its current extent as it's min/max widths,
        ' because it's resize range should just be signle pixel to the right of its current 
        ' extent.
        ' 
        If Me.LockedWidth AndAlso Not Me.Layout.Grid.DesignMode Then
            ' A locked column outside design mode pins both limits to its current right edge.
            ' checkMaximum is set so later columns can only lower leftMostMax.
            rightMostMin = rightMostCurr
            leftMostMax = rightMostCurr

            checkMaximum = True
        Else
            rightMostMin = rightMostCoord + Me.MinWidthActual
            leftMostMax = rightMostCoord + Me.MaxWidthActual

            ' A MaxWidthActual of 0 means no maximum, so leftMostMax is not a real limit until
            ' some column supplies one.
            checkMaximum = (0 <> Me.MaxWidthActual)
        End If


        Do While Not currCol Is Nothing
            If Not (Me Is currCol) Then
                ' This marks each linked column as synchronized as a side effect, so a later
                ' Synchronize call on it returns at once.
                currCol.AdjustOriginDuringColSynch()

                rightMostCoord = currCol.Header.OverallOrigin

                selOffset = currCol.Header.RowSelectorExtent

                rightMostCoord = rightMostCoord + selOffset

                'save the min and max positions
                Dim colMinRight As Integer = rightMostCoord + currCol.MinWidthActual
                Dim colMaxRight As Integer = rightMostCoord + currCol.Extent

                ' Linked columns are pinned by LockedWidth even in design mode; only this
                ' column is exempt there.
                If currCol.LockedWidth Then
                    colMinRight = colMaxRight

                    If checkMaximum Then
                        leftMostMax = Math.Min(leftMostMax, colMaxRight)
                    Else
                        leftMostMax = colMaxRight
                        checkMaximum = True
                    End If
                Else
                    'If the column is not fully to the Left of the initial column, check it's minWidth and MaxWidth
                    '
                    If 0 <> currCol.MaxWidthActual Then
                        Dim tempLeftMovement As Integer = rightMostCoord + currCol.MaxWidthActual
                        If checkMaximum Then
                            leftMostMax = Math.Min(leftMostMax, tempLeftMovement)
                        Else
                            leftMostMax = tempLeftMovement
                            ' this column had a maximum width
                            checkMaximum = True
                        End If

                    End If

                End If

                'the largest of all minimum right coords will be the min
                'the smallest of all max right coords will be the max (if
                'this is within the min range
                rightMostMin = Math.Max(rightMostMin, colMinRight)
                ' The largest minimum right edge and the largest current right edge are kept,
                ' and only the smallest maximum. This makes the range fit every linked column
                ' at once.
                rightMostCurr = Math.Max(rightMostCurr, colMaxRight)
            End If

            currCol = currCol.GetSynchronizedCol(NavigateType.Next)

        Loop

        'if no column limits the maximum right coord then use 0 for no max set
        '
        If Not checkMaximum Then
            ' With no capped column, leftMostMax is 0, which callers read as no maximum.
            leftMostMax = 0
        End If
    End Sub

#End Region ' GetSynchedColsRighCoordRange Private Method

#Region "InsertAfterLinkedList Internal Method"

    Friend Sub InsertAfterLinkedList(ByVal existing As UltraGridColumn)

        ' Unlinking first means the column is never in two places in a list. existing must not
        ' be Nothing.
        Me.RemoveFromLinkedList()

        'insert this object in the list after existing
        Me.prevLinkedColumn = existing
        Me.nextLinkedColumn = existing.nextLinkedColumn
        existing.nextLinkedColumn = Me
        If Not Me.nextLinkedColumn Is Nothing Then
            Me.nextLinkedColumn.prevLinkedColumn = Me
        End If
    End Sub

#End Region ' InsertAfterLinkedList Internal Method

#Region "RemoveFromLinkedList"

    Friend Sub RemoveFromSynchronizedColList()
        Me.RemoveFromLinkedList()
        ' Clearing synchronizedWidth stops SynchColsOnWidthChange from updating it while the
        ' column is unlinked.
        Me.synchronizedWidth = 0

    End Sub

    ''' <summary>
    ''' The neighbours are spliced to each other before this column's links are cleared. For an
    ''' unlinked column this only clears two links that are already Nothing.
    ''' </summary>
    Private Sub RemoveFromLinkedList()

        If Not Me.nextLinkedColumn Is Nothing Then
            Me.nextLinkedColumn.prevLinkedColumn = Me.prevLinkedColumn
        End If
        If Not Me.prevLinkedColumn Is Nothing Then
            Me.prevLinkedColumn.nextLinkedColumn = Me.nextLinkedColumn
        End If

        Me.nextLinkedColumn = Nothing
        Me.prevLinkedColumn = Nothing

    End Sub

#End Region ' RemoveFromLinkedList

#Region "LinkedListColumn Internal Properties"

    Friend ReadOnly Property NextLinkedListItem() As UltraGridColumn
        Get
            Return Me.nextLinkedColumn
        End Get
    End Property

    Friend ReadOnly Property PrevLinkedListItem() As UltraGridColumn
        Get
            Return Me.prevLinkedColumn
        End Get
    End Property

#End Region ' LinkedListColumn Internal Properties

#Region "WidthDelta Property"

    Friend Sub AdjustWidthDuringColSynch(ByVal adjustment As Integer)
        ' A zero adjustment keeps synchronizedWidth as it is but is still passed on to the
        ' region or band.
        If adjustment <> 0 Then
            Me.synchronizedWidth = Me.GetActualWidth() + adjustment
        End If

        ' columns within groups are synchronized by the group
        '
        If Me.Group Is Nothing Then
            If Not Me.Header.ExclusiveColScrollRegion Is Nothing Then
                Me.Header.ExclusiveColScrollRegion.AdjustWidthDuringColSynch(Me.Header, adjustment)
            Else
                Me.Band.AdjustWidthDuringColSynch(adjustment)
            End If
        End If
    End Sub

#End Region ' WidthDelta Property

#Region "MinMax Active Width"

    Friend ReadOnly Property MaxWidthActual() As Integer
        Get
            Return Me.MaxWidth
        End Get
    End Property

    ''' <summary>
    ''' An explicit MinWidth is used as is. Otherwise the floor depends on the column-level
    ''' style (cell styles are ignored), plus cell spacing on both sides. Example: a scroll bar
    ''' width of 17 with spacing 2 gives 17 + 4 = 21.
    ''' </summary>
    Friend ReadOnly Property MinWidthActual() As Integer
        Get
            If Me.MinWidth > 0 Then
                Return Me.MinWidth
            End If
            Dim minimum As Integer
            Select Case Me.GetStyleResolved(Nothing)
                Case ColumnStyle.EditButton, ColumnStyle.CheckBox, ColumnStyle.TriStateCheckBox, ColumnStyle.DropDown, ColumnStyle.DropDownList, ColumnStyle.DropDownValidate, ColumnStyle.DropDownCalendar
                    minimum = SystemInformation.VerticalScrollBarWidth
                Case Else
                    minimum = Me.MinColWidthSetting
            End Select

            ' Negative cell spacing counts as 0.
            minimum += 2 * Math.Max(0, Me.Band.CellSpacingResolved)

            Return Math.Max(Me.MinWidth, minimum)
        End Get
    End Property

#End Region ' MinMax Active Width

#Region "GetRelatedVisibleColumn Method"

    Public Function GetRelatedVisibleColumn(ByVal relation As VisibleRelation) As UltraGridColumn
        ' Returns Nothing when the column is not in a band.
        If Nothing Is Me._band Then
            Return Nothing
        Else
            Return Me._band.GetRelatedVisibleCol(Me, UltraGridBand.MapToNavigateType(relation), True)
        End If
    End Function

#End Region ' GetRelatedVisibleColumn Method

#Region "GetSynchronizedCol() Method"

    Friend Function GetSynchronizedCol() As UltraGridColumn
        Return Me.GetSynchronizedCol(NavigateType.Next)
    End Function

#End Region ' GetSynchronizedCol() Method


End Class
