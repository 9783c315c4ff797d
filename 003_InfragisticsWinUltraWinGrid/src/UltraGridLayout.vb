' Holds a grid's layout state and derives sizes and colors from it: appearance holders, band and
' scroll-region collections, shared editors, cursors and images all belong to one UltraGridLayout,
' which InitGrid ties to its grid. Appearance lookups pass from ResolveAppearance and
' ResolveColors into MergeLayoutAppearances and MergeOverrideAppearances, which are given the
' caller's unresolved-property flags. After deserialization, OnDeserializationComplete links value
' lists, scroll regions, bands and the scrollbar look to this layout again. OnDispose unhooks
' property-change handlers from its sub-objects before disposing them and calls the base class
' last. Cursors are loaded on first use and kept, the caption height is cached once it is nonzero,
' and InitializeDrawingFlag advances a draw counter each time painting starts or ends.
#Region "Imports"

Imports System
Imports System.IO
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Reflection
Imports System.Security.Permissions
Imports System.Xml
Imports System.CodeDom

Imports Infragistics.Win
Imports Infragistics.Shared

#End Region

#Region "UltraGridLayout Class"
''' <summary>
''' A class that stores information about the layout characteristics for an UltraWinGrid 
''' </summary>
''' <remarks>
''' <p class="body">UltraGridLayout contains information regarding how the grid renders itself. 
''' It specifies what colors, fonts, and so forth the grid uses. By changing the value of 
''' properties exposed by the UltraGridLayout object, you can change the appearance and functionality 
''' of the grid.</p>
''' </remarks>
<Serializable(), TypeConverterAttribute(GetType(UltraGridLayout.LayoutTypeConverter))> _
Partial Public Class UltraGridLayout
    Inherits KeyedSubObjectBase
    Implements ICloneable, _
               ISelectionStrategyProvider, _
               System.Runtime.Serialization.ISerializable, _
               IImageListProvider, _
               ISupportPresets

#Region "Private Consts"

    Friend Const SUMMARY_FOOTER_SHADE_AMOUNT As Integer = 20

    Private Const FILTER_ROW_CACHE_STEP As Integer = 6

    Private Const LastLayoutAppearanceIndex As Integer = 3

#End Region


#Region "Private Members"

    Private _borderStyle As UIElementBorderStyle

    Private _borderStyleCaption As UIElementBorderStyle
    ''' <summary>
    ''' Starts True in both constructors and is set True again by OnDeserializationComplete, so the
    ''' column lists count as out of date until something clears the flag.
    ''' </summary>
    Private _synchronizedColListsDirty As Boolean
    ''' <summary>
    ''' Zero means "not computed": CachedCaptionHeight recomputes whenever this is 0, so a caption
    ''' that resolves to no height is measured again on every read.
    ''' </summary>
    Private _cachedCaptionHeight As Integer

    ''' <summary>
    ''' Indexed by LayoutAppearanceIndex cast to Integer; OnDispose walks every slot, unhooks its
    ''' change handler and resets it.
    ''' </summary>
    Private _appearanceHolders() As AppearanceHolder = Nothing
    ''' <summary>
    ''' Nothing until InitGrid runs; the pass-through properties return Nothing while it is unset,
    ''' but CachedCaptionHeight reads its Text directly and so needs InitGrid to have run first.
    ''' </summary>
    Private _grid As UltraGridBase = Nothing
    Private overrideObj As UltraGridOverride = Nothing

    Private _bands As BandsCollection = Nothing
    ''' <summary>
    ''' Bands read from a serialized layout; OnDeserializationComplete initializes these before the
    ''' live _bands collection.
    ''' </summary>
    Private loadedBands As BandsSerializer = Nothing
    Private _colScrollRegions As ColScrollRegionsCollection = Nothing
    Private _rowScrollRegions As RowScrollRegionsCollection = Nothing
    Private _appearances As AppearancesCollection = Nothing
    Private selectionStrategyGroupByRow As SelectionStrategyBase = Nothing
    Private selectionStrategyColumn As SelectionStrategyBase = Nothing


    Private element As UltraGridUIElement = Nothing

    Private _autoFitStyle As AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.None


    Private cachedFontHeight As Integer = 0
    Private cachedBaseFontHeight As Integer = 0

    Private _initializingAllSubItems As Boolean = False

    Private _scrollingColumns As Boolean = False
    Private _addNewBox As AddNewBox = Nothing
    Private _groupByBox As GroupByBox = Nothing
    Private _ignoreDataSourePositionChange As Boolean = False
    Private _scrollableRowCountVersion As Integer = 0

    ''' <summary>
    ''' Given the Appearances collection in OnDeserializationComplete and disposed in OnDispose.
    ''' </summary>
    Private _scrollbarLook As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = Nothing

    ' cached cursors 
    ' 
    Private _autoSizeCursor As System.Windows.Forms.Cursor = Nothing
    Private _rowAutoSizeCursor As System.Windows.Forms.Cursor = Nothing
    Private _lineUpCursor As System.Windows.Forms.Cursor = Nothing
    Private _lineDownCursor As System.Windows.Forms.Cursor = Nothing

    Private _rowChildElementsCacheVersion As Integer = 0
    Private _scrollStyle As ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Deferred
    Private _dontFireCellChangeEvent As Boolean = False


    Private maxBandDepthCurrentlyEnforced As Integer = UltraGridBand.MAX_BAND_DEPTH

    ''' <summary>
    ''' Shared editor instances that DisposeCachedEditors releases together; the mask editor is the
    ''' only one whose events the layout unhooks there before disposing it.
    ''' </summary>
    Private _editorWithMask As EditorWithMask = Nothing
    Private _editorWithText As EditorWithText = Nothing
    Private _colorPickerEditor As ColorPickerEditor = Nothing
    Private _checkEditor As CheckEditor = Nothing
    Private _checkEditorTriState As CheckEditor = Nothing
    Private _dateTimeEditor As DateTimeEditor = Nothing

    ' Renderer used to draw images asynchronously, such as a spinning wait animation
    ' or a loading image placeholder.
    '
    Private _imageRenderer As EmbeddableImageRenderer = Nothing

    ' ---------------------------------------------------------------------------------------
    Private _embeddableElementBeingEdited As EmbeddableUIElementBase = Nothing
    Private _embeddableElementBeingEdited_RowScrollRegion As RowScrollRegion = Nothing
    Private _embeddableElementBeingEdited_ColScrollRegion As ColScrollRegion = Nothing
    Private _cancellingEditOperationFlag As Boolean = False
    Private _forceExitEditOperationFlag As Boolean = False
    Private lastHookedEditor As EmbeddableEditorBase = Nothing
    Private _embeddableEditor_BeforeEnterEditModeEventHandler As CancelEventHandler = Nothing
    Private _embeddableEditor_AfterEnterEditModeEventHandler As EventHandler = Nothing
    Private _embeddableEditor_BeforeExitEditModeEventHandler As Infragistics.Win.BeforeExitEditModeEventHandler = Nothing
    Private _embeddableEditor_AfterExitEditModeEventHandler As EventHandler = Nothing
    Private _embeddableEditor_BeforeDropDownEventHandler As CancelEventHandler = Nothing
    Private _embeddableEditor_AfterCloseupEventHandler As EventHandler = Nothing
    Private _embeddableEditor_KeyDownEventHandler As System.Windows.Forms.KeyEventHandler = Nothing
    Private _embeddableEditor_KeyUpEventHandler As System.Windows.Forms.KeyEventHandler = Nothing
    Private _embeddableEditor_KeyPressEventHandler As System.Windows.Forms.KeyPressEventHandler = Nothing
    Private _embeddableEditor_SelectionChangedEventHandler As System.EventHandler = Nothing
    ' ---------------------------------------------------------------------------------------


    Private defaultActiveFilterDropDownButtonImage As Image = Nothing
    Private sigmaImage As Image = Nothing
    Private _filterDropDownButtonImageFromResource As Image = Nothing
    Private sigmaImageFromResource As Image = Nothing

    ' Cache images in the resource file
    Private _cardExpansionImage As Image = Nothing
    Private _cardExpansionImageInverse As Image = Nothing

    Private rowFiltersVersionNumber As Integer = 0


    Private _lastAutoSizeEditEventArgs As CancelableAutoSizeEditEventArgs = Nothing

    ' Used by the tooltips shown on cells whose text is cut off.
    '
    Private lastResolvedCellRow As UltraGridRow = Nothing
    Private lastResolvedCellColumn As UltraGridColumn = Nothing
    Private lastResolvedCellAppData As New AppearanceData
    ''' <summary>
    ''' Starts with no property flags set, matching the empty AppearanceData above.
    ''' </summary>
    Private lastResolvedCellFlags As Infragistics.Win.AppearancePropFlags = _
        CType(0, Infragistics.Win.AppearancePropFlags)

    Private in_EnsureDataSourceAttached As Boolean = False
    Private dataSourceAttachedAtLeastOnce As Boolean = False

    Private _retainRowPropertyCategories As RowPropertyCategories = RowPropertyCategories.None

    Private _rowLayoutVersion As Integer = 0

    Private _isExportLayout As Boolean = False

    ' The cell that is going into edit mode.
    ' 
    Private _cellGoingIntoEditMode As UltraGridCell = Nothing

#Region "CLR2 Changes - UseFixedHeaders"

    Private _fixedHeaderOnImageFromResource As Image = Nothing
    Private _fixedHeaderOffImageFromResource As Image = Nothing


    Private _useScrollWindow As UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.Both

#End Region

#Region "CLR2 Changes - ScrollBehavior"

    Private _scrollBounds As ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem

#End Region

    Private _grandVerifyVersion As Integer = 0


    Private _loadStyle As LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows

    Private _calcReference As GridReference = Nothing
    Private calcManagerNotificationsSuspended_Counter As Integer = 0

    Private _storedCellValuesRow As UltraGridRow = Nothing
    Private storedCellValues As Hashtable = Nothing

    Private _dataErrorImageFromResource As Image = Nothing

    Private _fixedRowsCollectionsVersion As Integer = 0

    ' The filter operator editors are created lazily, since they are costly to create
    ' and usually only one of them is used.
    ' 
    Private filterOperatorEditor_AboveOperand As EmbeddableEditorBase = Nothing
    Private filterOperatorEditor_WithOperand As EmbeddableEditorBase = Nothing

    Private _filterOperatorValueListAll As ValueList = Nothing
    Private filterRowComboEditor As EditorWithCombo = Nothing
    Private filterRowTextEditor As EditorWithText = Nothing
    Private _filterClearButtonImageFromResource As Image = Nothing
    Private _filterRowSelectorImageFromResource As Image = Nothing

    ' Cache of the value list items used for filtering.
    ' 

#Region "NewColumnLoadStyle, NewBandLoadStyle"
    Private _newColumnLoadStyle As NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Show
    Private _newBandLoadStyle As NewBandLoadStyle = Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Show

    Private _inApplyLoadedBands As Boolean = False
    Private _isScrolling As Boolean = False

    Private _columnHeaderHeightVersionNumber As Integer = 0
#End Region ' NewColumnLoadStyle, NewBandLoadStyle

#Region "CaptionVisible"


#End Region ' CaptionVisible


#Region "Drawing Related"

    ''' <summary>
    ''' Starts at 1 and is incremented by InitializeDrawingFlag on every call, whether drawing
    ''' starts or ends.
    ''' </summary>
    Private _drawSequence As Integer = 1

    ''' <summary>
    ''' Exposed read-only through IsDrawing and changed only by InitializeDrawingFlag.
    ''' </summary>
    Private drawing As Boolean = False

    ' The paint rect of the grid, so only what's visible is scrolled into view.
    '
    Friend lastPaintRect As Rectangle = Rectangle.Empty

#End Region

#Region "Multi-Cast Appearance Related"

    Private multiCastAppearances As Hashtable = Nothing
    Private multicastAppearancePropChangeHandler As SubObjectPropChangeEventHandler = Nothing

#End Region

    ' Overrides for the default new column load style and new band load style.
    ' This will be set when the grid is importing a non-xml file.

    Private initializeRowSuspendedFor As UltraGridRow = Nothing
    Private initializeRowSuspendedFor_List As ArrayList = Nothing
#End Region ' Private Members

    ''' <summary>
    ''' The keyed constructor runs the same two steps; the dirty flag is set before Reset is called.
    ''' </summary>
    Public Sub New()
        ' Set this flag because at the time this gets constructed, the grid
        ' is not yet assigned this layout.
        '
        Me._synchronizedColListsDirty = True

        Me.Reset()
    End Sub

    ''' <summary>
    ''' Class constructor 
    ''' </summary>
    ''' <param name="key">The key assigned to this layout object within its containing collection</param>
    ''' <remarks>This constructor is used by the infrastructure. Use the parameterless constructor to create a layout.</remarks>
    Public Sub New(ByVal key As String)

        ' A VB constructor must call the base constructor as its first statement, so the key
        ' reaches KeyedSubObjectBase before the flag is set or Reset runs.
        MyBase.New(key)

        ' Set this flag because at the time this gets constructed, the grid
        ' is not yet assigned this layout.
        '
        Me._synchronizedColListsDirty = True

        Me.Reset()
    End Sub

    ''' <summary>
    ''' Disposes each non-Nothing entry in array order; a Nothing or empty array does nothing and
    ''' Nothing entries are skipped. An exception from one Dispose call leaves the entries after it
    ''' undisposed, since nothing here catches it.
    ''' </summary>
    Friend Shared Sub DisposeObjects(ByVal objectsToDispose As System.IDisposable())
        If objectsToDispose Is Nothing Then
            Return
        End If

        If objectsToDispose.Length = 0 Then
            Return
        End If

        For i As Integer = 0 To objectsToDispose.Length - 1
            If objectsToDispose(i) IsNot Nothing Then
                objectsToDispose(i).Dispose()
            End If
        Next i
    End Sub

#Region "ScrollingColumns"

    ''' <summary>
    ''' The setter only stores the value; it raises no notification, so callers reading it see the
    ''' change at once and nothing else reacts.
    ''' </summary>
    Friend Property ScrollingColumns() As Boolean
        Get
            Return Me._scrollingColumns
        End Get
        Set(ByVal Value As Boolean)
            If Me._scrollingColumns <> Value Then
                Me._scrollingColumns = Value
            End If
        End Set
    End Property
#End Region

#Region "InitializingAllSubItems"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property InitializingAllSubItems() As Boolean
        Get
            Return Me._initializingAllSubItems
        End Get
    End Property

#End Region

#Region "IgnoreDataSourePositionChange"

    Friend Property IgnoreDataSourePositionChange() As Boolean
        Get
            Return Me._ignoreDataSourePositionChange
        End Get
        Set(ByVal Value As Boolean)
            If Me._ignoreDataSourePositionChange <> Value Then
                Me._ignoreDataSourePositionChange = Value
            End If
        End Set
    End Property
#End Region 'IgnoreDataSourePositionChange


#Region "HasBackgroundImage and IsBackgroundScrollable Properties"

    ''' <summary>
    ''' True only when the layout has an appearance whose background image has both a positive
    ''' height and a positive width, so a 0-pixel image counts as no image.
    ''' </summary>
    Friend ReadOnly Property HasBackgroundImage() As Boolean
        Get
            If Me.HasAppearance Then
                Dim img As Image = Me.Appearance.Data.ImageBackground
                Return img IsNot Nothing AndAlso img.Height > 0 AndAlso img.Width > 0
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Decides whether the data area for this direction can be moved by scrolling the window
    ''' contents. The UseScrollWindow setting must allow the direction, the data area must not opt
    ''' out, and the layout background must be opaque and plain. Example: with UseScrollWindow set
    ''' to VerticalOnly, a call with vertical False returns False at the first check.
    ''' </summary>
    Friend Function IsBackgroundScrollable(ByVal vertical As Boolean) As Boolean
        If vertical Then
            If Infragistics.Win.UltraWinGrid.UseScrollWindow.Both <> Me.UseScrollWindow AndAlso _
                Infragistics.Win.UltraWinGrid.UseScrollWindow.VerticalOnly <> Me.UseScrollWindow Then
                Return False
            End If
        Else
            If Infragistics.Win.UltraWinGrid.UseScrollWindow.Both <> Me.UseScrollWindow AndAlso _
                Infragistics.Win.UltraWinGrid.UseScrollWindow.HorizontalOnly <> Me.UseScrollWindow Then
                Return False
            End If
        End If

        ' A fixed region's background is never scrollable. 
        If Me.DataAreaElement IsNot Nothing AndAlso Me.DataAreaElement.dontUseUseScrollWindow Then
            Return False
        End If

        ' With no layout appearance there is no translucent color, image or gradient to examine,
        ' so the answer is True.
        If Not Me.HasAppearance Then Return True

        ' An empty back color skips the alpha test; an alpha below 255, for example 128, makes the
        ' background partly transparent and so not scrollable.
        If Not Me.Appearance.BackColor.IsEmpty Then
            If CInt(Me.Appearance.BackColor.A) < 255 Then
                Return False
            End If
        End If

        If Me.HasBackgroundImage Then Return False

        ' Default and None count as a solid fill; any other gradient style is scrollable only when
        ' BackColor2 is empty, so the gradient has no second color.
        Select Case Me.Appearance.BackGradientStyle
            Case GradientStyle.Default, GradientStyle.None
                Return True
            Case Else
                Return (Me.Appearance.BackColor2 = Color.Empty)
        End Select
    End Function

#End Region

#Region "UseScrollWindow"
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    EditorBrowsable(EditorBrowsableState.Advanced), Browsable(False)> _
    Public Property UseScrollWindow() As UseScrollWindow
        Get
            Return Me._useScrollWindow
        End Get
        Set(ByVal Value As UseScrollWindow)
            ' Validation runs only when the value changes, and an undefined enum value throws
            ' InvalidEnumArgumentException naming the property before the field is touched.
            If Value <> Me._useScrollWindow Then
                If Not System.Enum.IsDefined(GetType(UseScrollWindow), Value) Then
                    Throw New InvalidEnumArgumentException("UseScrollWindow", CInt(Value), GetType(UseScrollWindow))
                End If

                Me._useScrollWindow = Value

            End If
        End Set
    End Property

    ''' <summary>
    ''' Both is the default, so only other values are serialized; ResetUseScrollWindow restores Both
    ''' through the property setter and its validation.
    ''' </summary>
    Friend Function ShouldSerializeUseScrollWindow() As Boolean
        Return Not (Infragistics.Win.UltraWinGrid.UseScrollWindow.Both = Me._useScrollWindow)
    End Function

    Friend Sub ResetUseScrollWindow()
        Me.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.Both
    End Sub
#End Region


    ''' <summary>
    ''' Measures the caption once and caches the height without borders; the border thickness for
    ''' BorderStyleCaption is added on each read, so a border style change takes effect without
    ''' clearing the cache. Example: a 16-pixel image becomes 17; with 13-pixel text stacked above
    ''' or below a centered image the cache is 17 + 13 + 4 = 34, and side by side it is max(13 + 4,
    ''' 17) = 17.
    ''' </summary>
    Friend ReadOnly Property CachedCaptionHeight() As Integer
        Get
            If Me._cachedCaptionHeight = 0 Then

                Dim context As New ResolveAppearanceContext(GetType(UltraGridLayout), _
                    CType(65028552L, AppearancePropFlags))
                ' IsCaption makes ResolveAppearance merge the Caption appearance before the
                ' Default appearance.
                context.IsCaption = True

                Dim imageSize As New Size(0, 0)
                ' A Nothing grid text skips the text measurement in both branches, leaving only
                ' the image height.
                Dim captionTextDummy As String = Me._grid.Text

                'resolve/merge together the caption appearance data
                Dim captionAppearanceData As New AppearanceData()
                Me.ResolveAppearance(captionAppearanceData, context)

                If captionAppearanceData.Image IsNot Nothing Then
                    ' Looks up the appearance's image through the grid's image list; if that gives
                    ' Nothing, imageSize stays 0 by 0.
                    Dim captionImage As Image = captionAppearanceData.GetImage(Me.Grid.ImageList)

                    If captionImage IsNot Nothing Then
                        imageSize = captionImage.Size

                        ' Leave room so that drawing the border doesn't cut off the top
                        ' row of image pixels.
                        '
                        imageSize.Height += 1
                    End If
                End If

                ' A centered image placed at the top or bottom stacks with the text, so the
                ' heights are added; any other alignment puts them side by side, where the taller
                ' one wins.
                If (captionAppearanceData.ImageVAlign = VAlign.Top OrElse captionAppearanceData.ImageVAlign = VAlign.Bottom) _
                        AndAlso captionAppearanceData.ImageHAlign = HAlign.Center Then

                    Me._cachedCaptionHeight = imageSize.Height

                    If captionTextDummy IsNot Nothing Then

                        ' the font height is only calculated for the band since
                        ' we only support one font for the caption rows
                        Dim textHeight As Integer = Me.CalculateFontSize(captionAppearanceData, captionTextDummy).Height
                        ' Text height is added on top of the image height here, and the 4 pixels
                        ' of spacing are added only for nonzero text.
                        Me._cachedCaptionHeight += textHeight

                        ' Add no spacing if the text is empty.
                        '
                        If textHeight <> 0 Then
                            ' reserve some space for spacing between UIElements
                            Me._cachedCaptionHeight += 4
                        End If
                    End If

                Else ' otherwise factor in the text height and the image height

                    If captionTextDummy IsNot Nothing Then

                        ' the font height is only calculated for the actived band since
                        ' we only support one font for the caption rows
                        Me._cachedCaptionHeight = Me.CalculateFontSize(captionAppearanceData, captionTextDummy).Height

                        ' Leave the caption height at 0 if the text is empty.
                        '
                        If Me._cachedCaptionHeight <> 0 Then
                            ' reserve some space for spacing between UIElements
                            Me._cachedCaptionHeight += 4
                        End If
                    End If

                    ' Side by side, the image sets the height only when it is taller than the text
                    ' height plus spacing.
                    If imageSize.Height > Me._cachedCaptionHeight Then
                        Me._cachedCaptionHeight = imageSize.Height
                    End If

                End If
            End If

            ' Adds the caption border on the top and the bottom; for example, a border thickness
            ' of 1 turns a cached 17 into 19.
            If Me._cachedCaptionHeight <> 0 Then
                Return Me._cachedCaptionHeight + 2 * Me.GetBorderThickness(Me.BorderStyleCaption)
            Else
                ' No caption content means no caption row, so no border height is added either.
                Return 0
            End If
        End Get
    End Property


#Region "ActiveRow and ActiveCell Pass-throughs"
    ''' <summary>
    ''' Returns the active row.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property ActiveRow() As UltraGridRow
        Get
            ' Hands the query to the grid; a layout not yet attached to a grid reports no active
            ' row.
            If Me._grid IsNot Nothing Then
                Return Me._grid.ActiveRow
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the active cell.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property ActiveCell() As UltraGridCell
        Get
            ' UltraGrid.ActiveCell should be used to determine the active cell. It checks
            ' if the active row is indeed the right row.
            '
            Dim ultra As UltraGrid = TryCast(Me._grid, UltraGrid)

            If ultra IsNot Nothing Then
                Return ultra.ActiveCell
            End If

            Return Nothing
        End Get
    End Property

    ' Returns the grid's active row without the filtering that the ActiveRow
    ' property goes through.
    '
    Friend ReadOnly Property ActiveRowInternal() As UltraGridRow
        Get
            If Me._grid IsNot Nothing Then
                Return Me._grid.ActiveRowInternal
            End If

            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property ActiveCellInternal() As UltraGridCell
        Get
            Dim ultra As UltraGrid = TryCast(Me._grid, UltraGrid)

            If ultra IsNot Nothing Then
                Return ultra.ActiveCellInternal
            End If

            Return Nothing
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Height the add-new box needs: the larger of its prompt/button height and the height the band
    ''' buttons take, plus its border on both sides.
    ''' </summary>
    Friend ReadOnly Property AddNewBoxMaxHeight() As Integer
        Get
            ' Hidden add-new box must not affect the grid layout calculations.
            ' 
            If Me.AddNewBox.Hidden Then
                Return 0
            End If

            Dim boxHeight As Integer = Me.AddNewBox.PromptSize.Height
            Dim minReqdHeight As Integer = 0
            ' One button row is the button height plus 3 plus the button border on both sides; for
            ' example a 20-pixel button with thickness 2 gives 20 + 3 + 4 = 27.
            Dim minReqdHeight_ButtonArea As Integer = Me._addNewBox.ButtonHeight + 3 + 2 * Me.GetButtonThickness(Me._addNewBox.ButtonStyleResolved)

            If minReqdHeight_ButtonArea > boxHeight Then
                boxHeight = minReqdHeight_ButtonArea
            End If

            ' Gets the space required if we are in compact or full mode
            ' according to hierarchy
            Dim prevBand As UltraGridBand
            Dim currentLevel As Integer
            Dim idx As Integer

            ' If there are no bands, minReqdHeight stays 0 and the result is the box height plus
            ' borders.
            If Me.Bands IsNot Nothing Then
                prevBand = Nothing

                If Infragistics.Win.UltraWinGrid.AddNewBoxStyle.Full = Me._addNewBox.Style Then
                    ' In Full style the starting height is the larger of the band offset and
                    ' whatever box height is left above one button row, plus another band offset;
                    ' each band then adds to it in the loop below.
                    minReqdHeight = Math.Max(Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET, boxHeight - minReqdHeight_ButtonArea) + Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET
                Else
                    ' Compact style returns here without walking the bands, so the number and
                    ' depth of bands do not change its height.
                    minReqdHeight = Math.Max(Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT, boxHeight - minReqdHeight_ButtonArea) + Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT

                    ' In compact mode return what adding two band offsets
                    ' gives on top of the allowed height.
                    '
                    Return System.Math.Max(boxHeight, minReqdHeight) + 2 * GetBorderThickness(Me._addNewBox.BorderStyle) + _
                        Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT * 2
                End If

                ' Only visible bands count. The first adds one button row; a band at the same or a
                ' shallower level than the previous one starts a new row and adds a button row
                ' plus the vertical spacing; a deeper band adds only the band offset. Example for
                ' levels 0, 1, 1 with a 27-pixel row: 27, then the offset, then 27 plus the
                ' spacing.
                For idx = 0 To Me.Bands.Count - 1

                    If Not Me._bands(idx).Hidden Then

                        currentLevel = Me._bands(idx).HierarchicalLevel

                        If prevBand Is Nothing Then
                            minReqdHeight = minReqdHeight + minReqdHeight_ButtonArea
                        ElseIf currentLevel <= prevBand.HierarchicalLevel Then
                            minReqdHeight = minReqdHeight + minReqdHeight_ButtonArea + Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_MIN_SPACING_VERT
                        Else
                            minReqdHeight = minReqdHeight + Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET
                        End If

                        prevBand = Me._bands(idx)
                    End If
                Next
            End If

            Return System.Math.Max(boxHeight, minReqdHeight) + 2 * GetBorderThickness(Me._addNewBox.BorderStyle)
        End Get
    End Property

#Region " Color Manipulation Methods "

    ''' <summary>
    ''' Subtracts the amount from each of red, green and blue and clamps each to 0..255, keeping
    ''' alpha; for example (200, 100, 10) by 20 gives (180, 80, 0). A negative amount adds instead,
    ''' which LightenColor relies on.
    ''' </summary>
    Friend Shared Function DarkenColor(ByVal color As Color, ByVal byAmount As Integer) As Color

        Return System.Drawing.Color.FromArgb(CInt(color.A), _
            Math.Min(255, Math.Max(0, color.R - byAmount)), _
            Math.Min(255, Math.Max(0, color.G - byAmount)), _
            Math.Min(255, Math.Max(0, color.B - byAmount)))
    End Function


    ''' <summary>
    ''' Lightens unless doing so would push any channel past 255, in which case it darkens. Example
    ''' by 20: (100, 100, 100) becomes (120, 120, 120), while (250, 100, 100) would reach 270 in red
    ''' and so becomes (230, 80, 80).
    ''' </summary>
    Friend Shared Function GetColorShade(ByVal color As Color, ByVal byAmount As Integer) As Color

        If byAmount + color.R > 255 OrElse _
            byAmount + color.B > 255 OrElse _
            byAmount + color.G > 255 Then

            Return DarkenColor(color, byAmount)
        Else
            Return LightenColor(color, byAmount)
        End If
    End Function

    ''' <summary>
    ''' Passing the negated amount to DarkenColor adds it to each channel, with the same 0..255
    ''' clamping.
    ''' </summary>
    Friend Shared Function LightenColor(ByVal color As Color, ByVal byAmount As Integer) As Color

        ' Just reverse the darken color method.
        '
        Return DarkenColor(color, -byAmount)

    End Function

#End Region ' Color Manipulation Methods


#Region " Appearance Handling Methods "


    ''' <summary>
    ''' Fills back, fore and border colors the context still lists as unresolved and appData has not
    ''' set, using the preference colors as the last resort; context is ByRef so the caller sees the
    ''' cleared flags. Outside the selected pass, fore and border colors are first tried from the
    ''' layout's Default appearance.
    ''' </summary>
    Friend Sub ResolveColors( _
        ByRef appData As AppearanceData, _
        ByRef context As ResolveAppearanceContext, _
        ByVal preferenceBack As Color, _
        ByVal preferenceBorder As Color, _
        ByVal preferenceFore As Color, _
        ByVal selectedPass As Boolean _
        )

        ' Tells which color we are missing...
        '
        Dim needBackColor As Boolean = _
            (context.UnresolvedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
            Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor)
        Dim needBorderColor As Boolean = _
            (context.UnresolvedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso _
            Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor)
        Dim needForeColor As Boolean = _
            (context.UnresolvedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
            Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor)

        ' If needed forecolor, before settling for black forecolor, try the 
        ' forecolor of layout appearance.
        '
        If needForeColor AndAlso Not selectedPass Then

            Dim foreContext As ResolveAppearanceContext = context
            ' Only ForeColor is asked for in this merge, so the Default appearance cannot supply
            ' other properties here.
            foreContext.UnresolvedProps = AppearancePropFlags.ForeColor
            Me.MergeLayoutAppearances( _
                appData, _
                foreContext, _
                UltraGridLayout.LayoutAppearanceIndex.Default)
            ' Recomputed after the merge, so the preference color is used only if the Default
            ' appearance had no fore color either.
            needForeColor = Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor)
        End If

        ' If needed border color, before settling for black border color, try the 
        ' border color of the layout appearance.
        '
        If needBorderColor AndAlso Not selectedPass Then

            Dim borderContext As ResolveAppearanceContext = context
            ' Only BorderColor is asked for in this merge, for the same reason as the fore color
            ' one above.
            borderContext.UnresolvedProps = AppearancePropFlags.BorderColor
            Me.MergeLayoutAppearances( _
                appData, _
                borderContext, _
                UltraGridLayout.LayoutAppearanceIndex.Default)
            needBorderColor = Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor)
        End If

        If needBackColor Then
            appData.BackColor = preferenceBack
            ' needBackColor is True only when the BackColor bit is set, so Xor here always clears
            ' that bit.
            context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.BackColor
        End If

        If needForeColor Then
            appData.ForeColor = preferenceFore
            context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.ForeColor
        End If


        ' The selected pass returns here, after back and fore colors are filled, so it never takes
        ' the preference border color; a pass that needs no border color returns too.
        If selectedPass OrElse Not needBorderColor Then
            Return
        End If

        If needBorderColor Then
            appData.BorderColor = preferenceBorder
            context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.BorderColor
        End If


        If needBackColor Then
            appData.BackColor = preferenceBack
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.BackColor
        Else
            If needForeColor Then
                appData.ForeColor = preferenceFore
                context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.ForeColor
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads the override's appearance through GetAppearanceIfAllocated and skips the merge when
    ''' that returns Nothing or when there is no override object at all.
    ''' </summary>
    Friend Sub MergeOverrideAppearances( _
        ByRef appData As AppearanceData, _
        ByRef context As ResolveAppearanceContext, _
        ByVal index As UltraGridOverride.OverrideAppearanceIndex)

        If Me.overrideObj IsNot Nothing Then
            Dim overrideAppearance As AppearanceBase = Me.overrideObj.GetAppearanceIfAllocated(index)
            If overrideAppearance IsNot Nothing Then
                overrideAppearance.MergeData(appData, context.UnresolvedProps)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the overload above, but takes the property flags directly instead of a resolve
    ''' context.
    ''' </summary>
    Friend Sub MergeOverrideAppearances( _
        ByRef appData As AppearanceData, _
        ByRef flags As Infragistics.Win.AppearancePropFlags, _
        ByVal index As UltraGridOverride.OverrideAppearanceIndex)

        If Me.overrideObj IsNot Nothing Then
            Dim overrideAppearance As AppearanceBase = Me.overrideObj.GetAppearanceIfAllocated(index)

            If overrideAppearance IsNot Nothing Then
                overrideAppearance.MergeData(appData, flags)
            End If
        End If
    End Sub

    ''' <summary>
    ''' False when the layout has no override object, without asking any appearance.
    ''' </summary>
    Friend Function HasOverrideAppearance(ByVal index As UltraGridOverride.OverrideAppearanceIndex) As Boolean

        Return (Me.overrideObj IsNot Nothing) AndAlso Me.overrideObj.HasAppearance(index)

    End Function

    ''' <summary>
    ''' Works like MergeOverrideAppearances, but on the layout's own appearance at the given index,
    ''' and does nothing when that appearance is not allocated.
    ''' </summary>
    Friend Sub MergeLayoutAppearances( _
        ByRef appData As AppearanceData, _
        ByRef context As ResolveAppearanceContext, _
        ByVal index As UltraGridLayout.LayoutAppearanceIndex)

        Dim layoutAppearance As AppearanceBase = Me.GetAppearanceIfAllocated(index)

        If layoutAppearance IsNot Nothing Then
            layoutAppearance.MergeData(appData, context.UnresolvedProps)
        End If
    End Sub

    ''' <summary>
    ''' A caption context takes the caption appearance first; the layout's Default appearance
    ''' then fills what is still unresolved.
    ''' </summary>
    Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
        If context.IsCaption Then
            Me.MergeLayoutAppearances(appData, context, UltraGridLayout.LayoutAppearanceIndex.Caption)
        End If

        Me.MergeLayoutAppearances(appData, context, UltraGridLayout.LayoutAppearanceIndex.Default)
    End Sub

#End Region ' Appearance Handling Methods

#Region "Serialization/Deserialization support"

    ''' <summary>
    ''' Passes True for calledFromEndInit, which is forwarded to both band collections.
    ''' </summary>
    Friend Sub OnDeserializationComplete()
        Me.OnDeserializationComplete(True)
    End Sub

    ''' <summary>
    ''' Links the deserialized sub-objects back to this layout: the appearance holders are set up
    ''' first, then value lists get the Appearances collection, scroll regions and bands get this
    ''' layout, and the scrollbar look gets the appearances last. Any sub-object that is Nothing is
    ''' skipped.
    ''' </summary>
    Friend Sub OnDeserializationComplete(ByVal calledFromEndInit As Boolean)

        SynchronizedColListsDirty = True

        ' Initialize the appearance holders
        '
        Me.InitAppearanceHolders()

        ' Initialize the ValueLists Collection
        '
        If Me._valuelists IsNot Nothing Then
            Me._valuelists.InitAppearances(Me._appearances)
        End If

        If Me._colScrollRegions IsNot Nothing Then
            Me._colScrollRegions.InitLayout(Me)
        End If

        If Me._rowScrollRegions IsNot Nothing Then
            Me._rowScrollRegions.InitLayout(Me)
        End If

        ' Initialize the Bands
        '
        If Me.loadedBands IsNot Nothing Then
            Me.loadedBands.InitLayout(Me, calledFromEndInit)
        End If

        If Me._bands IsNot Nothing Then
            Me._bands.InitLayout(Me, calledFromEndInit)
        End If

        ' Set the new initialized scrollbarLook
        If Me._scrollbarLook IsNot Nothing Then
            Me._scrollbarLook.InitializeAppearances(Me.Appearances)
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Each editor field is disposed and set to Nothing, and the mask editor's InvalidChar and
    ''' InvalidOperation handlers are removed before its Dispose call.
    ''' </summary>
    Private Sub DisposeCachedEditors()
        If Me._editorWithMask IsNot Nothing Then

            ' Unsubscribe from the events the layout hooked.
            RemoveHandler Me._editorWithMask.InvalidChar, AddressOf Me.OnMaskEditControlInvalidChar
            RemoveHandler Me._editorWithMask.InvalidOperation, AddressOf Me.OnMaskEditControlInvalidOperation

            Me._editorWithMask.Dispose()
            Me._editorWithMask = Nothing
        End If

        If Me._editorWithText IsNot Nothing Then
            Me._editorWithText.Dispose()
            Me._editorWithText = Nothing
        End If

        If Me._colorPickerEditor IsNot Nothing Then
            Me._colorPickerEditor.Dispose()
            Me._colorPickerEditor = Nothing
        End If

        If Me._checkEditor IsNot Nothing Then
            Me._checkEditor.Dispose()
            Me._checkEditor = Nothing
        End If

        If Me._checkEditorTriState IsNot Nothing Then
            Me._checkEditorTriState.Dispose()
            Me._checkEditorTriState = Nothing
        End If

        If Me._dateTimeEditor IsNot Nothing Then
            Me._dateTimeEditor.Dispose()
            Me._dateTimeEditor = Nothing
        End If

        If Me._imageRenderer IsNot Nothing Then
            Me._imageRenderer.Dispose()
            Me._imageRenderer = Nothing
        End If

        ' Clear the cached default editors on all the columns.
        '
        If Me._bands IsNot Nothing Then
            Dim band As UltraGridBand
            Dim column As UltraGridColumn
            Dim bandsEnum As BandEnumerator = Me._bands.GetEnumerator()
            ' Visits every band and, inside it, every column, so no column in any band is left
            ' with its default editor unmarked.
            While bandsEnum.MoveNext()
                band = bandsEnum.Current

                Dim colsEnum As ColumnEnumerator = band.Columns.GetEnumerator()
                While colsEnum.MoveNext()
                    column = colsEnum.Current
                    column.DirtyDefaultEditor()
                End While
            End While
        End If
    End Sub

    ''' <summary>
    ''' Called to handle the 'Dispose' method call.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        If Me.overrideObj IsNot Nothing Then
            RemoveHandler Me.overrideObj.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler

            Me.overrideObj.Dispose()

            Me.overrideObj = Nothing
        End If


        If Me._colScrollRegions IsNot Nothing Then
            RemoveHandler Me._colScrollRegions.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler

            Me._colScrollRegions.Dispose()

            Me._colScrollRegions = Nothing

        End If

        If Me._rowScrollRegions IsNot Nothing Then
            RemoveHandler Me._rowScrollRegions.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler

            Me._rowScrollRegions.Dispose()

            Me._rowScrollRegions = Nothing

        End If

        If Me._appearanceHolders IsNot Nothing Then
            ' Steps through the holder slots by integer index up to the array length, so the array
            ' size, not the list of enum members, bounds the loop.
            Dim i As UltraGridLayout.LayoutAppearanceIndex = UltraGridLayout.LayoutAppearanceIndex.Default
            While CInt(i) < Me._appearanceHolders.Length
                If Me._appearanceHolders(CInt(i)) IsNot Nothing Then

                    ' Unhook subscription from the AppearanceHolder
                    RemoveHandler Me._appearanceHolders(CInt(i)).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                    ' Each holder is reset after its handler is removed and before its slot is set
                    ' to Nothing.
                    Me._appearanceHolders(CInt(i)).Reset()
                    Me._appearanceHolders(CInt(i)) = Nothing
                End If
                i = CType(CInt(i) + 1, UltraGridLayout.LayoutAppearanceIndex)
            End While
        End If


        ' dispose of scrollbar look
        If Me._scrollbarLook IsNot Nothing Then
            Me._scrollbarLook.Dispose()
        End If
        If Me.element IsNot Nothing Then
            Me.element.Dispose()
            Me.element = Nothing
        End If


        ' dispose of the cursors
        If Me._autoSizeCursor IsNot Nothing Then
            Me._autoSizeCursor.Dispose()
            Me._autoSizeCursor = Nothing
        End If

        If Me._rowAutoSizeCursor IsNot Nothing Then
            Me._rowAutoSizeCursor.Dispose()
            Me._rowAutoSizeCursor = Nothing
        End If

        If Me._lineUpCursor IsNot Nothing Then
            Me._lineUpCursor.Dispose()
            Me._lineUpCursor = Nothing
        End If

        If Me._lineDownCursor IsNot Nothing Then
            Me._lineDownCursor.Dispose()
            Me._lineDownCursor = Nothing
        End If


        ' Dispose of the images.
        ' 
        If Me.sigmaImageFromResource IsNot Nothing Then
            Me.sigmaImageFromResource.Dispose()
            Me.sigmaImageFromResource = Nothing
        End If

        If Me._filterDropDownButtonImageFromResource IsNot Nothing Then
            Me._filterDropDownButtonImageFromResource.Dispose()
            Me._filterDropDownButtonImageFromResource = Nothing
        End If

        If Me.defaultActiveFilterDropDownButtonImage IsNot Nothing Then
            Me.defaultActiveFilterDropDownButtonImage.Dispose()
            Me.defaultActiveFilterDropDownButtonImage = Nothing
        End If

        Me.ClearFilterRowCache()

        ' Dispose of the fixed header images
        If Me._fixedHeaderOnImageFromResource IsNot Nothing Then
            Me._fixedHeaderOnImageFromResource.Dispose()
        End If
        Me._fixedHeaderOnImageFromResource = Nothing

        If Me._fixedHeaderOffImageFromResource IsNot Nothing Then
            Me._fixedHeaderOffImageFromResource.Dispose()
        End If
        Me._fixedHeaderOffImageFromResource = Nothing

        If Me._dataErrorImageFromResource IsNot Nothing Then
            Me._dataErrorImageFromResource.Dispose()
            Me._dataErrorImageFromResource = Nothing
        End If

        ' Runs after the images and before the Appearances collection, the rows and the bands are
        ' disposed, so the column walk inside it can still reach the bands.
        Me.DisposeCachedEditors()

        If Me._appearances IsNot Nothing Then
            Me._appearances.Dispose()
            Me._appearances = Nothing
        End If

        ' Dispose the rows collection which in turn recursively disposes off all the rows.
        '
        If Me._rows IsNot Nothing Then
            Me._rows.Dispose()
        End If
        Me._rows = Nothing

        ' The bands are unhooked and disposed after the rows, which are disposed just above.
        If Me._bands IsNot Nothing Then
            RemoveHandler Me._bands.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            Me._bands.Dispose()
            Me._bands = Nothing
        End If


        ' The base class's disposal runs last, after every object this layout owns has been
        ' released.
        MyBase.OnDispose()
    End Sub


#Region "Reset Methods"

    ''' <summary>
    ''' Stores the grid and then calls ClearViewStyle(True); members that read _grid, such as
    ''' CachedCaptionHeight, need this call first.
    ''' </summary>
    Friend Sub InitGrid(ByVal grid As UltraGridBase)

        Me._grid = grid
        Me.ClearViewStyle(True)
    End Sub

    ''' <summary>
    ''' Does nothing without a grid. Otherwise the layout element takes the grid's client rectangle
    ''' first, and only then do the row and column scroll regions check whether their size changed,
    ''' so they see the new bounds.
    ''' </summary>
    Friend Sub UpdateUIElementRect()
        If Me._grid Is Nothing Then
            Return
        End If

        Me.UIElement.Rect = Me._grid.ClientRectangle
        Me.RowScrollRegions.CheckIfSizeChanged()
        Me.ColScrollRegions.CheckIfSizeChanged()
    End Sub

#End Region ' Reset Methods

#Region "Cursor properties"

    ''' <summary>
    ''' Used to create the AutoSizeCursor from the resource file.
    ''' </summary>
    Friend ReadOnly Property AutoSizeCursor() As System.Windows.Forms.Cursor

        Get
            ' see that we have the cursor
            If Me._autoSizeCursor Is Nothing Then
                ' Loaded on first access from the resource named "AutoSize.cur" in the assembly,
                ' scoped by UltraGridLayout's namespace; the stream is closed once the Cursor is
                ' built, and the cursor is kept until OnDispose.
                Dim str As Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(GetType(UltraGridLayout), "AutoSize.cur")
                Me._autoSizeCursor = New System.Windows.Forms.Cursor(str)
                str.Close()
            End If

            Return Me._autoSizeCursor
        End Get
    End Property


    ''' <summary>
    ''' Used to create the RowAutoSizeCursor from the resource file.
    ''' </summary>
    Friend ReadOnly Property RowAutoSizeCursor() As System.Windows.Forms.Cursor

        Get
            ' see that we have the cursor
            If Me._rowAutoSizeCursor Is Nothing Then
                ' Same lazy pattern as AutoSizeCursor, with the "RowAutoSize.cur" resource.
                Dim str As Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(GetType(UltraGridLayout), "RowAutoSize.cur")
                Me._rowAutoSizeCursor = New System.Windows.Forms.Cursor(str)
                str.Close()
            End If

            Return Me._rowAutoSizeCursor
        End Get
    End Property


    ''' <summary>
    ''' Used to create the LineDownCursor from the resource file.
    ''' </summary>
    Friend ReadOnly Property LineDownCursor() As System.Windows.Forms.Cursor

        Get
            ' see that we have the cursor
            If Me._lineDownCursor Is Nothing Then
                ' Same lazy pattern, with the "LineDown.cur" resource.
                Dim str As Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(GetType(UltraGridLayout), "LineDown.cur")
                Me._lineDownCursor = New System.Windows.Forms.Cursor(str)
                str.Close()
            End If

            Return Me._lineDownCursor
        End Get
    End Property

    ''' <summary>
    ''' Used to create the LineUpCursor from the resource file.
    ''' </summary>
    Friend ReadOnly Property LineUpCursor() As System.Windows.Forms.Cursor

        Get
            ' see that we have the cursor
            If Me._lineUpCursor Is Nothing Then
                ' Same lazy pattern, with the "LineUp.cur" resource.
                Dim str As Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(GetType(UltraGridLayout), "LineUp.cur")
                Me._lineUpCursor = New System.Windows.Forms.Cursor(str)
                str.Close()
            End If

            Return Me._lineUpCursor
        End Get
    End Property

#End Region ' Cursor properties

#Region "IImageListProvider"

    ''' <summary>
    ''' Gives the grid's image list to callers that use this layout as an IImageListProvider, or
    ''' Nothing before a grid is attached.
    ''' </summary>
    Private ReadOnly Property IImageListProvider_ImageList() As System.Windows.Forms.ImageList Implements IImageListProvider.ImageList
        Get
            If Me._grid Is Nothing Then
                Return Nothing
            End If

            Return Me._grid.ImageList
        End Get
    End Property

#End Region ' IImageListProvider

#Region "IsScrolling Internal Property"

    Friend Property IsScrolling() As Boolean
        Get
            Return Me._isScrolling

        End Get
        Set(ByVal value As Boolean)
            Me._isScrolling = value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property IsDrawing() As Boolean
        Get
            Return Me.drawing
        End Get
    End Property

    Friend ReadOnly Property DrawSequence() As Integer
        Get
            Return Me._drawSequence
        End Get
    End Property

    ''' <summary>
    ''' Every call, entering or leaving drawing, gives a new DrawSequence value, so values read
    ''' during two different paints never match. Leaving drawing also clears the bands' draw caches,
    ''' so cached drawing data lasts only as long as one paint.
    ''' </summary>
    Friend Sub InitializeDrawingFlag(ByVal newState As Boolean)
        Me._drawSequence += 1

        Me.drawing = newState

        If Not newState Then
            Me.Bands.ClearDrawCache()
        End If
    End Sub


#End Region

End Class 'UltraGridLayout
#End Region 'UltraGridLayout Class
