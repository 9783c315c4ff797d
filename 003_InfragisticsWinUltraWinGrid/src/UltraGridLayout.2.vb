#Region "Namespace Imports : used during development to help with code organization"
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region ' Namespace Imports : used during development to help with code organization

#Region "UltraGridLayout class"

' ---------------------------------------------------------------------------------
' ************* * * * * * * UltraGridLayout class * * * * * * * * * **************
' ---------------------------------------------------------------------------------
' The new UltraGridLayout class will act as the root UI object and host to the
' UltraGridBand objects.
'
''' <summary>
''' Used to specify the appearance for all of the columns and bands.
''' </summary>
''' <remarks>
''' <p class="body">The appearance of the grid layout effects the appearance for all of the associated bands and columns.
'''  In most cases the appearance is not set directly for the layout, but for its associated bands and columns.  
'''  The reason to use the appearance for the layout is to control anything that would
''' normally be unassociated with a band or column, such as the appearance for the background in
''' conjunction with the use of group-by-rows.
''' </p>
''' <p class="note">These layout settings can also be configured with the UltraGridOverride object found
''' in the UltraGrid.DisplayLayout.Override property.</p>
''' </remarks>
Partial Public Class UltraGridLayout

#Region "Private Accessors"

#Region "Grid"

    '----------------------------------------------------------------------------------
    ' The UltraGridLayout object must have a reference to the UltraGrid control
    ' since it will often need to use the UltraGrid control to manage errors and
    ' streaming. In addition, by keeping the UltraGridLayout separate from the
    ' grid control, we allow for there to be more than one UltraGridLayout for each
    ' UltraGrid.
    ' -----------------------------------------------------------------------------

    Friend Sub DirtyGridElement()
        ' Dirties primary metrics and invalidates, but not column metrics.
        Me.DirtyGridElement(True, True)
    End Sub ' DirtyGridElement

    ' Overload that takes in a boolean so we can limit what primary metrics we dirty 
    '
    Friend Sub DirtyGridElement(ByVal primaryMetricsDirty As Boolean)
        ' Invalidates by default.
        Me.DirtyGridElement(primaryMetricsDirty, True)
    End Sub

    ' DirtyGridElement with additional argument.
    '
    Friend Sub DirtyGridElement(ByVal primaryMetricsDirty As Boolean, ByVal fInvalidate As Boolean)
        ' Column metrics are left alone unless a caller asks for them.
        Me.DirtyGridElement(primaryMetricsDirty, fInvalidate, False)
    End Sub

    ' The dirtyColMetrics parameter also dirties the col metrics.
    ' 
    Friend Sub DirtyGridElement(ByVal primaryMetricsDirty As Boolean, ByVal fInvalidate As Boolean, ByVal dirtyColMetrics As Boolean)

        ' RowScrollRegions may allocate the collection and create its first region.
        If primaryMetricsDirty Then
            Me.RowScrollRegions.DirtyAllVisibleRows()
        End If

        ' The field is used instead of ColScrollRegions, so a layout with no column regions
        ' yet does not allocate them just to dirty them.
        If dirtyColMetrics AndAlso Not Nothing Is Me._colScrollRegions Then
            Me._colScrollRegions.DirtyMetrics()

            ' ValidateSynchronizedColLists rebuilds the synchronized column lists only while
            ' this flag is set.
            Me._synchronizedColListsDirty = True
        End If

        ' We only invalidate when the control is not in its first draw.
        ' This prevents the grey background artifact where the control
        ' did not get properly painted.
        '
        If Not Nothing Is _grid AndAlso Not Me._grid.FirstDraw Then
            Me.UIElement.DirtyChildElements(fInvalidate)
        End If

    End Sub ' DirtyGridElement

    ''' <summary>
    ''' Dirties the column metrics of the column scroll regions.
    ''' </summary>
    Friend Sub DirtyColMetrics(ByVal setScrollToBeginning As Boolean)
        If Not Nothing Is Me._colScrollRegions Then
            Me._colScrollRegions.DirtyMetrics(setScrollToBeginning)
        End If
    End Sub 'DirtyColMetrics

    ' DirtyComboArea method for dirtying just the area that displayes the combo.
    '
    Friend Sub DirtyComboArea()
        ' Only an UltraCombo has this area. For any other control this does nothing.
        If TypeOf Me._grid Is UltraCombo Then
            Dim uiElem As UIElement = DirectCast(Me._grid, UltraCombo).UIElement

            If Not uiElem Is Nothing Then
                uiElem.DirtyChildElements()
            End If
        End If
    End Sub

    Friend Sub DirtyDataAreaElement()
        ' The default does not dirty rows, but does invalidate.
        Me.DirtyDataAreaElement(False, True)
    End Sub 'DirtyDataAreaElement

    Friend Sub DirtyDataAreaElement(ByVal primaryMetricsDirty As Boolean, ByVal invalidate As Boolean)
        Me.DirtyDataAreaElement(primaryMetricsDirty, invalidate, False)
    End Sub 'DirtyDataAreaElement

    ''' <summary>
    ''' Marks the element data structures as dirty. NOTE: This is an internal method.
    ''' </summary>
    ''' <param name="primaryMetricsDirty">If true, it also causes the scroll region row collections to be marked dirty.</param>
    ''' <param name="invalidate">Causes the element to be repainted if true.</param>
    ''' <param name="bumpCellElemsVersion">Causes all cells' child elements cache version to be invalidated so all the cell's element's child elements will be verified.</param>
    Friend Sub DirtyDataAreaElement(ByVal primaryMetricsDirty As Boolean, ByVal invalidate As Boolean, ByVal bumpCellElemsVersion As Boolean)
        If primaryMetricsDirty Then
            Me.RowScrollRegions.DirtyAllVisibleRows()
        End If

        If Not Nothing Is Me._grid AndAlso Not Me._grid.FirstDraw Then
            Dim gridElement As UltraGridUIElement = Me.UIElement
            Dim dataAreaElem As UIElement

            ' Falls back to the whole grid element when the data area element does not exist.
            ' If there is no grid element either, nothing is dirtied.
            If Nothing Is gridElement OrElse _
                Nothing Is gridElement.DataAreaElement _
                Then
                dataAreaElem = gridElement
            Else
                dataAreaElem = gridElement.DataAreaElement
            End If

            If Not Nothing Is dataAreaElem Then
                dataAreaElem.DirtyChildElements(invalidate)
            End If

            ' If bumpCellElemsVersion is true, then invalidate all cells' child elements.
            '
            If bumpCellElemsVersion Then
                ' The cell cache version is bumped only inside this branch. With no grid, or
                ' during the first draw, it is left unchanged even when requested.
                Me.BumpCellChildElementsCacheVersion()
            End If
        End If
    End Sub 'DirtyDataAreaElement

    Friend ReadOnly Property DataAreaElement() As DataAreaUIElement
        Get
            Dim gridElement As UltraGridUIElement = Me.UIElement

            If Nothing Is gridElement Then
                Return Nothing
            End If

            Return gridElement.DataAreaElement
        End Get
    End Property

    ''' <summary>
    ''' Bumps the layout's merged cell version number that's used to invalidate merged cell values.
    ''' </summary>
    Friend Sub BumpMergedCellVersion()
        ' Uses the field, so bands are not created and no data source is attached just to bump
        ' versions.
        If Not Nothing Is Me._bands Then
            Dim band As UltraGridBand
            Dim enumerator As BandEnumerator = Me._bands.GetEnumerator
            While enumerator.MoveNext
                band = DirectCast(enumerator.Current, UltraGridBand)
                band.BumpMergedCellVersion()
            End While
        End If
    End Sub

#End Region

#Region "Bands Layout Utilities"

    ' -----------------------------------------------------------------------------
    ' Summary:
    ' Returns the overall extent for the bands. Will return either the sum of the
    ' scrollable band extents (width for vertical layout, height for horizontal 
    ' layout) or the maximum of the band extents (height for vert, width for horz).
    '
    Friend Property BandsOverallExtent() As Integer
        Get
            ' Make sure position and extents are calculated.
            '
            If Not Me.ColScrollRegions.InitializingMetrics Then
                ' InitializeMetrics sets this extent. The guard stops a read during
                ' InitializeMetrics from restarting it, and such a read gets the value as it
                ' stands at that moment.
                Me.ColScrollRegions.InitializeMetrics()
            End If
            Return Me.m_bandsOverallExtent
        End Get

        Set(ByVal Value As Integer)
            Me.m_bandsOverallExtent = Value
        End Set
    End Property

    Friend Function GetOverallExtent(ByVal csr As ColScrollRegion) As Integer

        Dim overallExtent As Integer = Me.BandsOverallExtent

        ' A region with zero or negative extent gets the plain bands extent, with no card area
        ' adjustment.
        If csr.Extent > 0 Then
            ' Check if we need to increase the card area width because of the AutoFit 
            ' card area and card area max columns setting.
            ' 
            For i As Integer = 0 To Me.Bands.Count - 1
                Dim band As UltraGridBand = Me.Bands(i)

                If band.CardView AndAlso Not band.HiddenResolved Then
                    ' A MaxCardAreaCols of zero or less falls back to 3 card columns.
                    Dim maxColumns As Integer = If(band.CardSettings.MaxCardAreaCols > 0, band.CardSettings.MaxCardAreaCols, 3)
                    Dim requiredWidth As Integer = band.CalculateRequiredCardAreaWidth(maxColumns)

                    If band.CardSettings.AutoFit Then
                        ' With AutoFit, the width is clamped to the region extent. Without it,
                        ' columns are dropped one at a time until the area fits or one column
                        ' is left, and one column may still be wider than the region. For
                        ' example, with an extent of 500, 3 columns needing 600 and 2 needing
                        ' 420, the result is 420.
                        requiredWidth = Math.Min(requiredWidth, csr.Extent)
                    Else
                        While requiredWidth > csr.Extent AndAlso maxColumns > 1
                            maxColumns -= 1
                            requiredWidth = band.CalculateRequiredCardAreaWidth(maxColumns)
                        End While
                    End If

                    ' Now also add the band's origin in the PreRowArea. Because that 
                    ' is the position where the card area starts so we need to have
                    ' the extra space there added to the required width.
                    '
                    overallExtent = Math.Max(overallExtent, requiredWidth + band.GetOrigin(BandOrigin.PreRowArea))
                End If
            Next
        End If

        Return overallExtent
    End Function

    ' Returns whether event is currently in progress.
    '
    Private Function InProgress(ByVal eventId As System.Enum) As Boolean

        ' Call InProgress on the grid to see if the event matching the id was fired.
        '
        Return Not Nothing Is Me._grid AndAlso Me._grid.IsEventInProgress(eventId)

    End Function

    Friend Sub ValidateSynchronizedColLists()
        If TypeOf Me._grid Is UltraGrid Then
            ' While InitializeLayout is running, the rebuild is postponed and the dirty flag
            ' stays set, so a later call does the work. The event id checked depends on
            ' whether the control is an UltraGrid or a drop down.
            If Not _synchronizedColListsDirty OrElse Me.InProgress(GridEventIds.InitializeLayout) Then
                Return
            End If
        Else
            If Not _synchronizedColListsDirty OrElse Me.InProgress(DropDownEventIds.InitializeLayout) Then
                Return
            End If
        End If

        Dim vsb As ViewStyleBase = Me.ViewStyleImpl
        ' The flag is cleared before the rebuild starts.
        _synchronizedColListsDirty = False

        If Not Nothing Is Me._bands Then
            Dim allowColSizingNonDefaultCount As Integer = 0
            ' Every visible band has its columns removed from the synchronized lists. When the
            ' view style is not a multi-band display, the loop stops after the first visible
            ' band, so only that band is counted.
            For i As Integer = 0 To Me._bands.Count - 1
                Dim band As UltraGridBand = Me._bands(i)

                If Not band.HiddenResolved Then
                    If band.AllowColSizingResolved <> AllowColSizing.Free Then
                        allowColSizingNonDefaultCount += 1
                    End If

                    If Not Nothing Is band.Columns Then
                        For j As Integer = 0 To band.Columns.Count - 1
                            band.Columns(j).RemoveFromSynchronizedColList()
                        Next
                    End If
                    If Not vsb.IsMultiBandDisplay Then
                        Exit For
                    End If
                End If
            Next

            If allowColSizingNonDefaultCount > 0 Then
                ' The allowColSizingNonDefaultCount variable above ensures we don't call BuildSynchronizedColLists
                ' when the column sizing mode of all the bands is free (default).
                '
                If Me._bands.Count > 0 AndAlso Not Nothing Is Me._bands(0) Then
                    ' The lists are rebuilt from band 0 only, and only when some visited band
                    ' resolves AllowColSizing to something other than Free.
                    Me._bands(0).BuildSynchronizedColLists(Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the AppearanceHolders to their default (empty) state.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="HasAppearance"></seealso>
    ''' <seealso cref="ResetAppearance"></seealso>
    ''' </remarks>
    Public Sub ResetAppearanceHolders()
        If Not Nothing Is Me._appearanceHolders Then

            Dim index As LayoutAppearanceIndex
            For index = LayoutAppearanceIndex.Default To CType(Me._appearanceHolders.Length - 1, LayoutAppearanceIndex)

                If Not Nothing Is Me._appearanceHolders(index) Then
                    ' ResetAppearance skips holders without an appearance, so empty holders
                    ' stay allocated but untouched.
                    Me.ResetAppearance(index)
                End If
            Next
        End If
    End Sub

    <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
 Private ReadOnly Property AppearanceHolders() As AppearanceHolder()
        Get
            If Me._appearanceHolders Is Nothing Then
                ' An upper bound of 3 gives four slots, 0 to 3. Every LayoutAppearanceIndex
                ' used must fall in that range.
                Me._appearanceHolders = New AppearanceHolder(3) {}
            End If
            Return Me._appearanceHolders
        End Get
    End Property

    ''' <summary>
    ''' Reads only. No holder or array is allocated here.
    ''' </summary>
    Friend Function GetHasAppearance(ByVal index As LayoutAppearanceIndex) As Boolean
        Return Not Nothing Is Me._appearanceHolders AndAlso _
            Not Nothing Is Me._appearanceHolders(index) AndAlso _
                Me._appearanceHolders(index).HasAppearance
    End Function

    Private Function ShouldSerializeAppearance(ByVal index As LayoutAppearanceIndex) As Boolean
        ' The check is made first so that GetAppearance does not allocate a holder for an
        ' unset slot.
        Return Me.GetHasAppearance(index) AndAlso Me.GetAppearance(index).ShouldSerialize
    End Function

    Private Sub ResetAppearance(ByVal index As LayoutAppearanceIndex)
        ' Nothing is reset and no notification is raised unless the slot has an appearance
        ' set.
        If Me.HasLayoutAppearance(index) AndAlso Not Nothing Is Me._appearanceHolders(index) Then
            Me._appearanceHolders(index).Reset()
            If index = LayoutAppearanceIndex.Default Then
                Me.OnBaseFontChanged()
            End If
            Me.NotifyPropChange(PropertyIds.Appearance)
        End If
    End Sub

    Private Function HasLayoutAppearance(ByVal index As LayoutAppearanceIndex) As Boolean
        ' Before getting the appearance, check to see if the appearance holder is
        ' allocated and the appearance is set.
        '
        If Not Nothing Is Me._appearanceHolders AndAlso Not Nothing Is Me._appearanceHolders(index) AndAlso _
            Me._appearanceHolders(index).HasAppearance Then
            Return True
        End If

        Return False
    End Function

    ' Same as GetAppearance except that it won't allocate a new appearance holder
    ' if it hasn't been already done.
    '
    Friend Function GetAppearanceIfAllocated(ByVal index As LayoutAppearanceIndex) As AppearanceBase
        ' Returns Nothing both when the slot is unallocated and when its holder has no
        ' appearance.
        If Not Nothing Is Me._appearanceHolders Then
            Dim holder As AppearanceHolder = Me._appearanceHolders(index)

            If Not Nothing Is holder AndAlso holder.HasAppearance Then
                Return holder.Appearance
            End If
        End If

        Return Nothing
    End Function

    Friend Function GetAppearance(ByVal index As LayoutAppearanceIndex) As AppearanceBase
        ' The holder is created on first use and its change event is routed to the layout's
        ' sub-object handler. The Collection is reassigned on every call, so the holder always
        ' refers to the current Appearances collection.
        If Nothing Is Me.AppearanceHolders(index) Then
            Me.AppearanceHolders(index) = New AppearanceHolder()
            AddHandler Me._appearanceHolders(index).SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
        Me.AppearanceHolders(index).Collection = Me.Appearances
        Return Me.AppearanceHolders(index).Appearance
    End Function

    Private Sub SetAppearance(ByVal index As LayoutAppearanceIndex, ByVal appearanceValue As AppearanceBase)
        If Nothing Is Me.AppearanceHolders(index) Then
            Me.AppearanceHolders(index) = New AppearanceHolder()
            AddHandler Me._appearanceHolders(index).SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If

        ' This is a reference comparison. Assigning the appearance that is already set raises
        ' no property change notification.
        If appearanceValue IsNot Me.AppearanceHolders(index).Appearance Then
            Me.AppearanceHolders(index).Collection = Me.Appearances
            Me.AppearanceHolders(index).Appearance = appearanceValue
            ' AppearancePropIds is indexed by LayoutAppearanceIndex, so it needs an entry for
            ' every slot.
            Me.NotifyPropChange(AppearancePropIds(index), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Indicates if the grid's display layout is this layout.
    ''' </summary>
    <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsDisplayLayout() As Boolean
        Get
            ' False when no grid is attached. A layout can be neither the display layout nor
            ' the print layout.
            Return Not Nothing Is Me._grid AndAlso Me Is Me._grid.DisplayLayout
        End Get
    End Property

    ''' <summary>
    ''' Indicates if the grid's print layout is this layout.
    ''' </summary>
    <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsPrintLayout() As Boolean
        Get
            Return Not Nothing Is Me._grid AndAlso Me Is Me._grid.PrintLayout
        End Get
    End Property

    Friend ReadOnly Property DataArea() As Rectangle
        Get
            ' Empty until the data area element exists.
            Dim dataAreaElem As UIElement = DataAreaElement

            If Not Nothing Is dataAreaElem Then
                Return dataAreaElem.RectInsideBorders
            End If

            Return Rectangle.Empty
        End Get
    End Property

    Friend ReadOnly Property BorderStyleSplitter() As Infragistics.Win.UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Raised
        End Get
    End Property

    ''' <summary>
    ''' The splitter bar width including borders.
    ''' </summary>
    <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
 Public ReadOnly Property SplitterBarWidth() As Integer
        Get
            ' With a border thickness of 1, the width is 3 + 2 × 1 = 5.
            Dim borderThickness As Integer = Me.GetBorderThickness(Me.BorderStyleSplitter)

            ' We want our extents to be even numbers, so that if there is room for
            ' any off-splitter scrollbars, that half of them get split to before and 
            ' the other half goes to after the splitter. The problem with odd number
            ' extents is that off splitters with odd number of pixels get one more
            ' pixels either before or after the splitter. So make the splitter ext-
            ' ent smallest odd number if odd is what you want. 3 instead of 1 or 5 
            ' instead of 3. In the middle 3 pixels you get the core where scrollbar
            ' arrows can be pressed.
            '
            Dim barWidth As Integer = 3

            ' Add 2 times the splitter border.
            '
            Return barWidth + 2 * borderThickness
        End Get
    End Property

    ''' <summary>
    ''' Returns true if any of the properties of this object have non-default values.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use the <b>Reset</b> method to reset all of the property values. Use the individual
    ''' <b>Has</b><i>Property</i>
    ''' method to test a property <b>Property</b> for a non-default value.
    ''' Use the individual <b>Reset</b><i>Property</i>
    ''' method to reset a property <b>Property</b> to its default value.
    ''' </remarks>
    Protected Friend Function ShouldSerialize() As Boolean

        Return Me.ShouldSerializeAddNewBox() OrElse
               Me.ShouldSerializeAppearance() OrElse
               Me.ShouldSerializeAppearances() OrElse
               Me.ShouldSerializeBands() OrElse
               Me.ShouldSerializeBorderStyleCaption() OrElse
               Me.ShouldSerializeCaptionAppearance() OrElse
               Me.ShouldSerializeColScrollRegions() OrElse
               Me.ShouldSerializeBorderStyle() OrElse
               Me.ShouldSerializeInterBandSpacing() OrElse
               Me.ShouldSerializeKey() OrElse
               Me.ShouldSerializeMaxColScrollRegions() OrElse
               Me.ShouldSerializeMaxRowScrollRegions() OrElse
               Me.ShouldSerializeOverride() OrElse
               Me.ShouldSerializeRowConnectorColor() OrElse
               Me.ShouldSerializeRowConnectorStyle() OrElse
               Me.ShouldSerializeRowScrollRegions() OrElse
               Me.ShouldSerializeScrollbars() OrElse
               Me.ShouldSerializeTabNavigation() OrElse
               Me.ShouldSerializeTag() OrElse
               Me.ShouldSerializeValueLists() OrElse
               Me.ShouldSerializeViewStyle() OrElse
               Me.ShouldSerializeViewStyleBand() OrElse
               Me.ShouldSerializeAutoFitStyle() OrElse
               Me.ShouldSerializeAppearanceHolders() OrElse
               Me.ShouldSerializeScrollBarLook() OrElse
               Me.ShouldSerializeScrollStyle() OrElse
               Me.ShouldSerializeMaxBandDepth() OrElse
               Me.ShouldSerializePriorityScrolling() OrElse
               Me.ShouldSerializeFilterDropDownButtonImage() OrElse
               Me.ShouldSerializeFilterDropDownButtonImageActive() OrElse
               Me.ShouldSerializeSummaryButtonImage() OrElse
               Me.ShouldSerializeUseFixedHeaders() OrElse
               Me.ShouldSerializeFixedHeaderOnImage() OrElse
               Me.ShouldSerializeFixedHeaderOffImage() OrElse
               Me.ShouldSerializeFixedRowOnImage() OrElse
               Me.ShouldSerializeFixedRowOffImage() OrElse
               Me.ShouldSerializeColumnScrollbarSmallChange() OrElse
               Me.ShouldSerializeScrollBounds() OrElse
               Me.ShouldSerializeLoadStyle() OrElse
               Me.ShouldSerializeCaptionVisible() OrElse
               Me.ShouldSerializeNewColumnLoadStyle() OrElse
               Me.ShouldSerializeNewBandLoadStyle()
    End Function

    ''' <summary>
    ''' Resets all of the properties to their default values.
    ''' </summary>
    ''' <remarks>
    ''' Use the <b>ShouldSerialize</b> method to determine
    ''' if a property has a non-default value.
    ''' Use the <b>Reset</b><i>Property</i>
    ''' method to reset the value of a specific proprty.
    ''' </remarks>
    Public Sub Reset()

        ' This flag is true while all the individual resets below run, and false again after
        ' the last one.
        Me._initializingAllSubItems = True
        Me.ResetGroupByBox()
        Me.ResetAddNewBox()
        ' The default appearance is reset first, which also resyncs the grid back color. The
        ' remaining holders are reset after it.
        Me.ResetAppearance()
        Me.ResetAppearanceHolders()
        Me.ResetAutoFitStyle()
        Me.ResetBands()
        Me.ResetInterBandSpacing()
        Me.ResetBorderStyle()
        Me.ResetBorderStyleCaption()
        Me.ResetCaptionAppearance()
        Me.ResetColScrollRegions()
        Me.ResetMaxColScrollRegions()
        Me.ResetMaxRowScrollRegions()
        Me.ResetOverride()
        Me.ResetRowConnectorColor()
        Me.ResetRowConnectorStyle()
        Me.ResetRowScrollRegions()
        Me.ResetScrollbars()
        Me.ResetTabNavigation()
        Me.ResetValueLists()
        Me.ResetViewStyle()
        Me.ResetViewStyleBand()
        Me.ResetScrollBarLook()
        Me.ResetScrollStyle()
        Me.ResetMaxBandDepth()
        Me.ResetPriorityScrolling()
        Me.ResetFilterDropDownButtonImage()
        Me.ResetFilterDropDownButtonImageActive()
        Me.ResetSummaryButtonImage()
        Me.ResetUseFixedHeaders()
        Me.ResetFixedHeaderOnImage()
        Me.ResetFixedHeaderOffImage()
        Me.ResetFixedRowOnImage()
        Me.ResetFixedRowOffImage()
        Me.ResetColumnScrollbarSmallChange()
        Me.ResetScrollBounds()
        Me.ResetLoadStyle()
        Me.ResetCaptionVisible()
        Me.ResetFilterOperatorsValueList()
        Me.ResetNewColumnLoadStyle()
        Me.ResetNewBandLoadStyle()

        Me._initializingAllSubItems = False
    End Sub

    ''' <summary>
    ''' Provides access to the column scroll regions collection. You use this
    ''' property to access the collection of column scroll regions displayed in the current layout.
    ''' </summary>        
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property ColScrollRegions() As ColScrollRegionsCollection
        Get
            If Nothing Is Me._colScrollRegions Then
                Me._colScrollRegions = New ColScrollRegionsCollection(Me)
                AddHandler Me._colScrollRegions.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' An empty collection is given a first region only when a grid is attached and
            ' either InitializeLayout is running or the grid is not initializing. In every
            ' other case the collection is returned empty.
            If Me._colScrollRegions.Count < 1 AndAlso Not Nothing Is Me._grid _
                 AndAlso (Me._grid.InInitializeLayout OrElse Not _grid.Initializing) Then
                Me._colScrollRegions.InitFirstRegion()
            End If

            Return Me._colScrollRegions
        End Get
    End Property

    ''' <summary>
    ''' Checks allocation without creating the collection or its first region.
    ''' </summary>
    Friend ReadOnly Property ColScrollRegionsAllocated() As Boolean
        Get
            Return Not Nothing Is Me._colScrollRegions
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the <b>ColScrollRegions</b> collection has been modified from it's default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Function ShouldSerializeColScrollRegions() As Boolean
        ' Uses the field so that a serialization check never allocates the collection.
        Return Not Nothing Is Me._colScrollRegions AndAlso Me._colScrollRegions.ShouldSerialize()
    End Function

    ''' <summary>
    ''' Resets the collection of <b>ColScrollRegions</b> to it's default value as well
    ''' as removing any <b>ColScrollRegion</b> items from the collection.
    ''' </summary>
    Public Sub ResetColScrollRegions()
        If Not Nothing Is Me._colScrollRegions Then
            Me._colScrollRegions.Reset()
        End If
    End Sub

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property RowScrollRegions() As RowScrollRegionsCollection
        Get
            If Nothing Is Me._rowScrollRegions Then
                Me._rowScrollRegions = New RowScrollRegionsCollection(Me)
                AddHandler Me._rowScrollRegions.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' The first region is created under the same rule as for the column scroll
            ' regions.
            If Me._rowScrollRegions.Count < 1 AndAlso Not Nothing Is Me._grid _
                 AndAlso (Me._grid.InInitializeLayout OrElse Not _grid.Initializing) Then
                Me._rowScrollRegions.InitFirstRegion()
            End If

            Return Me._rowScrollRegions
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the <b>RowScrollRegions</b> collection has been modified from it's default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Function ShouldSerializeRowScrollRegions() As Boolean
        ' Uses the field so that a serialization check never allocates the collection.
        Return Not Nothing Is Me._rowScrollRegions AndAlso Me._rowScrollRegions.ShouldSerialize()
    End Function

    ''' <summary>
    ''' Resets the collection of <b>RowScrollRegions</b> to it's default value as well
    ''' as removing any <b>RowScrollRegion</b> items from the collection.
    ''' </summary>
    Public Sub ResetRowScrollRegions()
        If Not Nothing Is Me._rowScrollRegions Then
            Me._rowScrollRegions.Reset()
        End If
    End Sub

#End Region ' Bands Layout Utilities

#End Region ' Private Accessors

#Region "Public Methods"

    ''' <summary>
    ''' Returns a string that represents the current object.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">Returns the Key property, if set, otherwise returns the "default" ToString representation.</p>
    ''' </remarks>
    Public Overrides Function ToString() As String

        ' A layout with no key is shown as its index in its primary collection, or as its type
        ' name when it is in no collection.
        If Me.Key Is Nothing OrElse Me.Key.Length = 0 Then
            If Not Me.PrimaryCollection Is Nothing Then
                Return Me.PrimaryCollection.IndexOf(Me).ToString
            Else
                Return Me.GetType().Name
            End If
        Else
            Return Me.Key
        End If
    End Function

#End Region ' Public Methods

#Region "Public Properties"

#Region "Appearance"

    ''' <summary>
    ''' Gets or sets the default appearance of the layout.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="ResetAppearances"></seealso>
    ''' </remarks>
    <LocalizedDescription("LD_UltraGridLayout_P_Appearance"), _
     LocalizedCategory("LC_Appearance"), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property Appearance() As AppearanceBase
        Get
            Return Me.GetAppearance(LayoutAppearanceIndex.Default)
        End Get

        Set(ByVal Value As AppearanceBase)
            Me.SetAppearance(LayoutAppearanceIndex.Default, Value)

            ' Synchronized the background colors of the appearance with that of
            ' the grid for backwards compatibility.
            '
            Me.SynchGridBackColor()
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasAppearance() As Boolean
        Get
            Return Me.GetHasAppearance(LayoutAppearanceIndex.Default)
        End Get
    End Property

    Protected Function ShouldSerializeAppearance() As Boolean
        Return Me.ShouldSerializeAppearance(LayoutAppearanceIndex.Default)
    End Function

    Public Sub ResetAppearance()
        Me.ResetAppearance(LayoutAppearanceIndex.Default)

        ' Synchronized the background colors of the appearance with that of
        ' the grid for backwards compatibility.
        '
        Me.SynchGridBackColor()
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
     LocalizedDescription("LD_UltraGridLayout_P_Appearances"), _
     LocalizedCategory("LC_Appearance")> _
    Public ReadOnly Property Appearances() As AppearancesCollection
        Get
            If Nothing Is Me._appearances Then
                Me._appearances = New AppearancesCollection(Me)
                AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me._appearances
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Function ShouldSerializeAppearances() As Boolean
        ' An allocated but empty collection is not serialized.
        Return Not Nothing Is Me._appearances AndAlso _
        Me._appearances.Count > 0
    End Function

    ' Private since AppearanceHolders is one of the serialization properties of
    ' UltraGridLayout and is not presented to the user.
    '
    Private Function ShouldSerializeAppearanceHolders() As Boolean
        If Not Nothing Is Me._appearanceHolders Then
            For i As Integer = 0 To Me._appearanceHolders.Length - 1
                If Not Nothing Is Me._appearanceHolders(i) AndAlso _
                    Me._appearanceHolders(i).ShouldSerialize() Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    Public Sub ResetAppearances()
        ' Clearing and its notification happen only when the collection was allocated.
        If Not Nothing Is Me._appearances Then
            Me._appearances.Clear()
            Me.NotifyPropChange(PropertyIds.Appearances)
        End If
    End Sub

#End Region

#Region "CaptionAppearance"

    ''' <summary>
    ''' Gets or sets the appearance of the caption.
    ''' </summary>
    <LocalizedDescription("LD_UltraGridLayout_P_CaptionAppearance"), _
     LocalizedCategory("LC_Appearance"), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property CaptionAppearance() As AppearanceBase
        Get
            Return Me.GetAppearance(LayoutAppearanceIndex.Caption)
        End Get
        Set(ByVal Value As AppearanceBase)
            Me.SetAppearance(LayoutAppearanceIndex.Caption, Value)
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasCaptionAppearance() As Boolean
        Get
            Return Me.GetHasAppearance(LayoutAppearanceIndex.Caption)
        End Get
    End Property

    Protected Function ShouldSerializeCaptionAppearance() As Boolean
        Return Me.ShouldSerializeAppearance(LayoutAppearanceIndex.Caption)
    End Function

    Public Sub ResetCaptionAppearance()
        Me.ResetAppearance(LayoutAppearanceIndex.Caption)
    End Sub

#End Region

#Region "Bands"

    ' Bands
    ' The Bands property provides access to a collection of UItraGridBand
    ' objects handles bands in the grid. Bands correspond to a single table
    ' of data usually. Bands can indicate relationships to other bands that
    ' correspond to Relations in dataSets. The UltraGridLayout object has at
    ' least one band in the Bands collection.
    ' ------------------------------------------------------------------
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     LocalizedDescription("LD_UltraGridLayout_P_Bands"), _
     LocalizedCategory("LC_Data")> _
    Public ReadOnly Property Bands() As BandsCollection
        Get
            ' See if the Bands collection is allocated
            '
            If Nothing Is _bands Then

                ' Instantiate a new bands collection
                '
                _bands = New BandsCollection(Me)
                ' A new collection always gets its root band straight away, so Bands never
                ' comes back empty from this accessor.
                AddHandler _bands.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                ' Create the root band
                '
                _bands.InternalAdd(Nothing, Nothing, Nothing)

            End If

            ' Every read of Bands can trigger data source attachment. Code that only needs to
            ' check for allocation should use m_bands instead.
            EnsureDataSourceAttached()

            Return _bands

        End Get
    End Property ' Bands

    Private Sub EnsureDataSourceAttached()
        ' The data source is attached at most once per layout. The reentrancy flag is needed
        ' because the attach path reads Bands, which calls back into this method.
        If Me.dataSourceAttachedAtLeastOnce OrElse in_EnsureDataSourceAttached Then
            Return
        End If

        If Nothing Is Me.Rows OrElse Nothing Is Me.Rows.Band Then
            Return
        End If

        ' Indicates whether or not this function is in progress. We don't want
        ' reentrancy around here.
        '
        in_EnsureDataSourceAttached = True

        Try
            ' If band 0 already has a binding manager, this counts as attached and the grid is
            ' not asked to verify.
            Me.dataSourceAttachedAtLeastOnce = Not Nothing Is Me._bands AndAlso Me._bands.Count > 0 AndAlso _
                Not Nothing Is Me._bands(0).BindingManager

            ' Attaching is tried only in a narrow state: exactly one band with no binding
            ' manager, a grid that is not initializing, and a layout that is not disposed. The
            ' grid must also have a DataSource and a BindingContext. If any of these fails,
            ' the flag stays false and the next Bands access tries again.
            If Not Me.dataSourceAttachedAtLeastOnce AndAlso Not Nothing Is Me._grid AndAlso _
                Not Me._grid.Initializing AndAlso Not MyBase.Disposed AndAlso _
                Not Nothing Is Me._grid.DataSource AndAlso Not Nothing Is Me._grid.BindingContext _
                AndAlso 1 = Me.Bands.Count AndAlso Nothing Is Me.Bands(0).BindingManager Then

                Me._grid.VerifyDataSourceAttached()
                Me.dataSourceAttachedAtLeastOnce = True
            End If
        Finally
            in_EnsureDataSourceAttached = False
        End Try
    End Sub 'EnsureDataSourceAttached

    Private ReadOnly Property LoadedBandsApplied() As Boolean
        Get
            Return Me.m_loadedBandsApplied
        End Get
    End Property

    Friend Sub ApplyLoadedBands()
        _inApplyLoadedBands = True

        Try
            ' These early returns leave m_loadedBandsApplied unchanged and keep loadedBands. A
            ' later call can then still apply them.
            If Nothing Is Me.Grid OrElse Nothing Is Me.Grid.BindingContext Then
                Return
            End If

            ' In design mode the bands are applied even without a DataSource.
            If Nothing Is Me.Grid.DataSource AndAlso Not Me.Grid.DesignMode Then
                Return
            End If

            ' Don't initialize band 0 if Printing_DontInitializeRows is set.
            '
            Dim utg As UltraGrid = TryCast(Me.Grid, UltraGrid)
            If Not Nothing Is utg AndAlso utg.Printing_DontInitializeRows Then
                Return
            End If

            ' NOTE: Calling Bands, not the field - Bands accessor ensures that
            ' there is a band 0 available.
            '
            If Me.Bands.Count > 0 Then
                ' Set before the bands are initialized. ListManagerUpdated reads it afterwards
                ' to decide whether to fire InitializeLayout.
                Me.m_loadedBandsApplied = True

                ' Only initialize the bands object if the loaded bands were found.
                '                
                If Not Nothing Is loadedBands Then

                    ' Only call InitializeFrom when the loadedBands(0) and the
                    ' Bands(0) are different.
                    '
                    If Me.loadedBands.Count <= 0 OrElse _
                        Not Object.ReferenceEquals(Me.loadedBands(0), Me.Bands(0)) Then

                        Me.Bands.InitializeFrom(Me.loadedBands, PropertyCategories.All)
                    End If
                End If
                Me.Bands.InitAppearanceHolders()
                ' The serializer is dropped once applied, so a later ApplyLoadedBands does not
                ' reapply old settings. The BandsSerializer getter creates a new one when
                ' needed.
                Me.loadedBands = Nothing

                ' InitializeLayout is fired from here only when band 0 already has columns,
                ' and then only once per grid.
                If Me.Bands(0).Columns.Count > 0 Then
                    ' Firing InitializeLayout here ensures that the InitializeLayout event is fired
                    ' and that users have columns added and customized before the Rows collection
                    ' is instantiated.
                    '                   
                    If Not Me._grid.InitializeLayoutFired Then
                        Me._grid.FireInitializeLayout(New InitializeLayoutEventArgs(Me))
                    End If

                    ' Dirty the rows collection instead of creating it, so that it get's created lazily 
                    ' when you actually access the Rows off the grid layout.
                    '
                    If Not Nothing Is Me._rows Then
                        Me._rows.DirtyRows()
                    End If
                End If

                ' Origins and visible rows are dirtied first, then the column metrics are
                ' dirtied without scrolling back to the start. Only after that are the metrics
                ' recomputed and the grid element dirtied with its primary metrics.
                Me.Bands.DirtyOrigins()
                Me.RowScrollRegions.DirtyAllVisibleRows()

                ' setting invalidate to false
                Me.ColScrollRegions.DirtyMetrics(False)
                Me.ColScrollRegions.InitializeMetrics()
                Me.DirtyGridElement(True)

            End If
        Finally
            _inApplyLoadedBands = False
        End Try
    End Sub 'ApplyLoadedBands

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Function ShouldSerializeBands() As Boolean
        If Not Nothing Is _bands Then
            ' When AlwaysSerializeBandsAndColumns is set, any band at all forces
            ' serialization, whether or not its values are defaults.
            If Me._bands.Count > 0 AndAlso Me.AlwaysSerializeBandsAndColumns Then
                Return True
            End If

            Dim band As UltraGridBand
            Dim enumerator As BandEnumerator = Me._bands.GetEnumerator
            While enumerator.MoveNext
                band = CType(enumerator.Current, UltraGridBand)
                If band.ShouldSerialize() Then
                    Return True
                End If
            End While
        End If
        Return False
    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
     EditorBrowsable(EditorBrowsableState.Never), _
     Browsable(False)> _
    Public ReadOnly Property BandsSerializer() As BandsSerializer
        Get
            ' Even reading this property allocates the serializer.
            If loadedBands Is Nothing Then
                loadedBands = New Infragistics.Win.UltraWinGrid.BandsSerializer(Me)
            End If

            ' The serializer is refilled from the live bands in two cases. The first is a
            ' plain UltraGridLayout, not a subclass, with bands allocated and an empty
            ' serializer. The second is a design-time save: the grid is not initializing, is
            ' serializing and is not inside InternalInSet_ListManager, and either it has a
            ' binding manager or the serializer is empty. Otherwise whatever was loaded into
            ' the serializer is returned as it stands.
            If ( _
                    ( _
                        Me.GetType() Is GetType(UltraGridLayout) AndAlso _
                        Not Me._bands Is Nothing AndAlso _
                        Me.loadedBands.Count <= 0 _
                    ) _
                    OrElse _
                    ( _
                        Not Me._grid Is Nothing AndAlso _
                        Not Me._grid.Initializing AndAlso _
                        Me._grid.DesignMode AndAlso _
                        ( _
                            Not Me.Grid.BindingManager Is Nothing OrElse _
                            Me.loadedBands.Count <= 0 _
                        ) AndAlso _
                        (Not _grid.InternalInSet_ListManager AndAlso Me._grid.IsSerializing) _
                    ) _
                ) Then

                loadedBands.Clear()
                Dim band As UltraGridBand
                ' Bands is the accessor, so refilling can also trigger data source attachment.
                Dim enumerator As BandEnumerator = Me.Bands.GetEnumerator
                While enumerator.MoveNext
                    band = CType(enumerator.Current, UltraGridBand)
                    loadedBands.Add(band)
                    If Not band Is Nothing Then
                        ' Marks the band as having come from the live collection rather than
                        ' from loaded settings.
                        band.addedInBandsSerializer = True
                    End If
                End While
            End If
            Return loadedBands
        End Get
    End Property

    Friend Sub InternalClearLoadedBands()
        If Not Me.loadedBands Is Nothing Then
            Me.loadedBands.Clear()
        End If
    End Sub

    ' Read-only property to get the instance of the bands serializer
    ' without allocating it if it hasn't been allocated.
    Friend ReadOnly Property LoadedBandsInternal() As BandsSerializer
        Get
            ' Unlike BandsSerializer, this never allocates.
            Return Me.loadedBands
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Function ShouldSerializeBandsSerializer() As Boolean
        Return Me.ShouldSerializeBands()
    End Function

    Public Sub ResetBands()
        If Not Nothing Is _bands Then
            Dim band As UltraGridBand
            Dim enumerator As BandEnumerator = Me._bands.GetEnumerator
            While enumerator.MoveNext
                band = CType(enumerator.Current, UltraGridBand)
                ' Each band's properties are reset, but no band is removed.
                band.Reset()
            End While
        End If
    End Sub

    ''' <summary>
    ''' Instantiate an instance of the data structure but do not populate with rows from the datasource.
    ''' </summary>
    ''' <remarks>
    ''' <para class="body">This method will set up the grid for the given datasource and datamember combination. What
    ''' this does is set the structure of the datasource and also set up columns for bands and
    ''' such. Similar to what happens when you change the DataSource or the
    ''' DataMember on the grid at designtime.</para>
    ''' 
    ''' <para class="note">Note: This method will clear only the rows of the data structure.
    ''' Any column customizations such as hidden columns, column widths, column captions, column
    ''' widths will not be cleared.</para>
    ''' </remarks>
    ''' <param name="dataSource">
    ''' An object that represents the data source whose row structure will be instantiated in the grid.
    ''' See <see cref="UltraGridBase.DataSource"/> documentation for the kind of data sources that grid
    ''' supports.
    ''' </param>
    ''' <param name="dataMember">
    ''' Specified the datamember within the <paramref name="dataSource"/>. If <paramref name="dataSource"/>
    ''' contains multiple datamembers such as DataSet, then this parameter specifies the table within the
    ''' dataset.
    ''' </param>
    Friend Sub ExtractDataStructure(ByVal dataSource As Object, ByVal dataMember As String)
        Try
            ' This flag makes ListManagerUpdated discard the loaded bands instead of applying
            ' them. The Finally clears it on every exit, including the early returns.
            Me.m_extractDataStructureOnly = True
            ' If there is no grid or no binding manager available, there is
            ' nothing further to do.
            '

            If Nothing Is Me.Grid Then
                Return
            End If

            ' The BindingContext indexer returns the manager for this source and member pair,
            ' creating one if needed.
            Dim bm As BindingManagerBase = Me.Grid.BindingContext(dataSource, dataMember)
            If Nothing Is bm Then
                Return
            End If

            Me.ListManagerUpdated(bm)

            ' Dispose off old rows.
            ' 
            If Not Nothing Is Me._rows Then
                ' Only the rows are cleared and unbound here. The band and column structure
                ' just built from the binding manager stays in place.
                Me._rows.InternalClearHelper()
                Me._rows.UnBind()
            End If
        Finally
            Me.m_extractDataStructureOnly = False
        End Try
    End Sub

    Friend ReadOnly Property ExtractDataStructureOnly() As Boolean
        Get
            Return Me.m_extractDataStructureOnly
        End Get
    End Property

    ' Called when the binding manager raises its ListChanged event.
    '
    Friend Sub ListManagerUpdated()
        If Not Nothing Is Me.Grid Then
            ' Always rebinds through the grid's current binding manager, which may be Nothing
            ' and then clears the structure.
            Me.ListManagerUpdated(Me.Grid.BindingManager)
        End If
    End Sub ' ListManagerUpdated(void)

    ' BindingManagerBase method for ListManagerUpdated
    '
    Private Sub ListManagerUpdated(ByVal bindingManager As BindingManagerBase)

        If Nothing Is Me._grid Then Return

        ' Calc manager notifications stay suspended while the bands are rebuilt. The Finally
        ' resumes them even when an exception is thrown or the method returns early.
        Me.SuspendCalcManagerNotifications()

        Try
            ' Store the MaxBandDepth that is currently enforced and is reflected on the band.
            '
            Me.maxBandDepthCurrentlyEnforced = Me.MaxBandDepth

            ' A Nothing binding manager tears down the whole structure. Rows and bands are
            ' disposed and dropped, and the next Bands access builds a fresh collection with
            ' only a root band. This early return skips ApplyLoadedBands, and InitializeLayout
            ' is not fired.
            If Nothing Is bindingManager Then

                ' Clear the banding
                '
                If Not Nothing Is Me._grid Then
                    Me._grid.ClearActiveRow()
                End If

                ' Clear the rows stuff
                '
                If Not Nothing Is _rows Then
                    _rows.InternalClearHelper()

                    _rows.UnBind()

                    ' Dispose so we don't get pestered by change notifications
                    '
                    _rows.Dispose()
                    _rows = Nothing

                End If

                If Not Nothing Is _bands Then
                    ' Dispose so we don't get pestered by change notifications
                    '
                    Me._bands.Dispose()
                    Me._bands = Nothing
                End If

                ' The field check keeps unallocated regions from being created. The accessor
                ' is then used only on a collection that already exists.
                If Not Nothing Is _colScrollRegions Then
                    Me._synchronizedColListsDirty = True
                    Me.ColScrollRegions.DirtyMetrics(True)
                End If

                If Not Nothing Is _rowScrollRegions Then
                    Me.RowScrollRegions.DirtyAllVisibleRows(True)
                End If
                Me.DirtyGridElement(True)
                Return
            End If

            ' Save off a copy of all the bands except for band 0 so we can reset 
            ' properties on them that set by the developer in an initialize layout
            ' event.
            '
            Dim savedBands As UltraGridBand() = Nothing

            If Me.Bands.Count < 1 Then
                ' Make sure the root band is allocated
                '
                Me.Bands.InternalAdd(Nothing, Nothing, Nothing)
            ElseIf Me.Bands.Count > 1 Then

                ' The bands after band 0 are removed and handed to InitListManager, so
                ' settings made on them can be carried onto the rebuilt child bands.
                savedBands = Me.Bands.ClearAllButBandZero()
            End If

            'get the data member from the grid
            Dim dataMember As String = Me._grid.DataMember

            ' If none of the item properties is anything other than a list, then use
            ' the first list property found as the data member.
            '
            If Not Nothing Is bindingManager Then
                ' When every item property is a list, the first list property becomes the data
                ' member and the binding is redone on that member. For example, member
                ' "Orders" with a single list property "Items" becomes "Orders.Items". An
                ' empty member becomes just "Items". With no item properties at all, the
                ' member is left unchanged.
                Dim vd As PropertyDescriptorCollection = bindingManager.GetItemProperties()

                ' Use a seperate flag to indicate that a non-list property was found.
                '
                Dim propertyFound As Boolean = False
                Dim datamemberProp As String = Nothing

                Dim pd As PropertyDescriptor
                For Each pd In vd

                    ' Arrays implement IList but count here as ordinary properties. One array
                    ' property is therefore enough to stop the data member from being
                    ' extended.
                    If GetType(IList).IsAssignableFrom(pd.PropertyType) AndAlso Not GetType(Array).IsAssignableFrom(pd.PropertyType) Then

                        ' Store the first list property that we find.
                        '
                        If Nothing Is datamemberProp Then
                            datamemberProp = pd.Name
                        End If

                        Continue For
                    End If

                    propertyFound = True
                    Exit For
                Next

                If Not propertyFound AndAlso Not Nothing Is datamemberProp Then
                    If Not Nothing Is dataMember AndAlso dataMember.Length <> 0 Then
                        dataMember &= "." & datamemberProp
                    Else
                        dataMember = datamemberProp
                    End If

                    ' The new manager is looked up from the grid's DataSource with the
                    ' extended member.
                    bindingManager = Me.Grid.BindingContext(Me.Grid.DataSource, dataMember)
                End If
            End If

            ' The field is safe here because the Bands calls above have allocated the
            ' collection and its root band.
            _bands(0).InitListManager(bindingManager, dataMember, savedBands)

            ' If extractDataStructureOnly is true, then don't call ApplyLoadedBands.
            ' 
            If Not Me.ExtractDataStructureOnly Then
                Me.ApplyLoadedBands()
            Else
                ' The loaded settings are discarded, so a structure-only extraction never
                ' applies them later.
                Me.loadedBands = Nothing
            End If
        Finally
            Me.ResumeCalcManagerNotifications()
        End Try

        ' InitializeLayout is fired here, after notifications have resumed, and only when the
        ' loaded bands were actually applied. ApplyLoadedBands may already have fired it, so
        ' InitializeLayoutFired prevents a second firing.
        If Me.LoadedBandsApplied Then
            If Not Me._grid.InitializeLayoutFired Then
                Me._grid.FireInitializeLayout(New InitializeLayoutEventArgs(Me))
            End If

            Dim combo As UltraCombo = TryCast(Me._grid, UltraCombo)
            If Not Nothing Is combo Then
                ' The combo is told only after InitializeLayout, once the loaded bands have
                ' been applied.
                combo.InternalDataSourceInitialized()
            End If
        End If
    End Sub ' ListManagerUpdated(BindingManagerBase)

#End Region ' Bands

#Region "ISelectionStrategyProvider Implementation"

    ''' <summary>
    ''' SelectionStrategyCell provides the selection strategy to use for cell
    ''' selection. If this is null then the selection strategy that is returned
    ''' for selection type of Extended is used.
    ''' <seealso cref="SelectionStrategyRow"/>
    ''' </summary>
    ''' <seealso cref="SelectionStrategyRow"/>
    Private ReadOnly Property SelectionStrategyCell() As SelectionStrategyBase _
      Implements ISelectionStrategyProvider.SelectionStrategyCell
        Get
            ' We only support cell and row selection for extended selection type.
            '
            Dim utg As UltraGrid = TryCast(Me._grid, UltraGrid)
            ' Only an UltraGrid gets selection strategies. Any other control gets Nothing.
            If Nothing Is utg Then
                Return Nothing
            End If

            Dim strategy As SelectionStrategyBase = Nothing

            If Me.HasOverride Then
                ' A strategy from the override takes precedence. The default is used only when
                ' the override returns Nothing.
                strategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyCell
            End If

            If Nothing Is strategy Then
                ' If there is no custom strategy then return the default one.
                '
                If Nothing Is Me.m_selectionStrategyCell Then
                    ' Created once and cached for this layout, tied to the grid present at
                    ' creation time.
                    Me.m_selectionStrategyCell = New SelectionStrategyExtended(utg)
                End If
                strategy = Me.m_selectionStrategyCell
            End If
            Return strategy
        End Get
    End Property

    ''' <summary>
    ''' SelectionStrategyRow provides the selection strategy to use for row
    ''' selection. If this is null then the selection strategy that is returned
    ''' for selection type of Extended is used.
    ''' <seealso cref="SelectionStrategyCell"/>
    ''' </summary>
    ''' <seealso cref="SelectionStrategyCell"/>
    Private ReadOnly Property SelectionStrategyRow() As SelectionStrategyBase _
      Implements ISelectionStrategyProvider.SelectionStrategyRow
        Get
            ' We only support cell and row selection for extended selection type.
            '
            Dim utg As UltraGrid = TryCast(Me._grid, UltraGrid)
            ' Only an UltraGrid gets selection strategies. Any other control gets Nothing.
            If Nothing Is utg Then
                Return Nothing
            End If

            Dim strategy As SelectionStrategyBase = Nothing

            If Me.HasOverride Then
                strategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyRow
            End If

            If Nothing Is strategy Then
                ' If there is no custom strategy then return the default one.
                '
                If Nothing Is Me.m_selectionStrategyRow Then
                    ' Created once and cached for this layout, tied to the grid present at
                    ' creation time.
                    Me.m_selectionStrategyRow = New SelectionStrategyExtended(utg)
                End If
                strategy = Me.m_selectionStrategyRow
            End If
            Return strategy
        End Get
    End Property

#End Region ' ISelectionStrategyProvider Implementation

#End Region ' Public Properties

#Region "Private Vars"

    Private m_bandsOverallExtent As Integer
    ' synchronizedColListsDirty makes it possible to reset the synchronized col list
    ' caches for columns if the column's hidden property is changed after the first
    ' initialization.
    '

    ' NOTE: Order of declaration of these two binding vars is important - the
    ' order of initialization and disposal is the reverse of the order of
    ' declaration.  UltraGridLayout implicitly depends upon this initialization
    ' order.
    '



    ' Selection strategy objects for Extended selection type. These are
    ' created in the get for SelectionStrategyCell and SelectionStrategyRow
    ' properties of the ISelectionStrategyProvider implementation.
    '
    Private m_selectionStrategyCell As SelectionStrategyBase
    Private m_selectionStrategyRow As SelectionStrategyBase

    ' Flag to indicate whether the loadedBands collection has been applied.
    ' It gets applied in ApplyLoadedBands.
    '
    Private m_loadedBandsApplied As Boolean
    ' The MaxBandDepth that is currently enforced and is reflected on the bands.
    '

    Private m_extractDataStructureOnly As Boolean

#End Region ' Private Vars

End Class ' UltraGridLayout

#End Region ' UltraGridLayout class
