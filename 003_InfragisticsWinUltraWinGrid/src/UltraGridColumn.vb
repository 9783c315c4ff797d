#Region "Imports statements"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win.CalcEngine

#End Region

#Region "UltraGridColumn Class"

<TypeConverter(GetType(UltraGridColumn.UltraGridColumnTypeConverter)), _
DefaultProperty("Key"), Serializable()> _
Partial Public Class UltraGridColumn
    Inherits KeyedSubObjectBase
    Implements ISerializable

    Implements IValueListsCollectionProvider

Implements ILayoutItem
Implements IGridBagConstraint

    Implements IEditType
    Implements IFormulaProvider
    
#Region "References to UltraGridColumn"
Friend Const DEFAULT_PROMPT_CHAR As Char = "_"c 

Friend Const DEFAULT_PAD_CHAR As Char = " "c

''' <summary>
''' Not used by the code in this file.
''' </summary>
Private Const MIN_COL_WIDTH_SETTING As Integer = 8
#End Region

#Region "Member Variables"


Private _band As UltraGridBand
Private _cloneData As ColumnCloneData
Private defaultAddRowCellValue As Object

''' <summary>
''' Together with hasWidthSet below, holds the column's set width. CellWidthDefault is the
''' measured default and is kept apart in cachedCellWidthDefault.
''' </summary>
Friend _width As Integer = 0
Private maskInputString As String

' Comparer that allows the user to specify a custom comparison function
'
Private comparer As IComparer = Nothing



Private activation As Activation = Activation.AllowEdit
Private _autoSizeEdit As DefaultableBoolean = DefaultableBoolean.Default
Private _buttonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter
Private _characterCasing As System.Windows.Forms.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
Private _cellMultiLine As DefaultableBoolean = DefaultableBoolean.Default
Private _maskClipMode As MaskMode = MaskMode.Raw
Private _maskDataMode As MaskMode = MaskMode.Raw
Private _maskDisplayMode As MaskMode = MaskMode.Raw

Private _nullable As Nullable = Nullable.Automatic
Private _hiddenWhenGroupBy As DefaultableBoolean = DefaultableBoolean.Default
Private _style As ColumnStyle = ColumnStyle.Default
Private _tabStop As Boolean = True
Private _sortIndicator As SortIndicator = SortIndicator.None
Private _isGroupByColumn As Boolean = False
Private _groupByHierarchyVersion As Integer = 0
Private _allowGroupBy As DefaultableBoolean = DefaultableBoolean.Default
Private _padChar As Char = DEFAULT_PAD_CHAR
''' <summary>
''' Zero means no lower limit. CellWidthDefault applies this only when it is greater than
''' zero.
''' </summary>
Private _minWidth As Integer = 0
''' <summary>
''' Zero means no upper limit, as with minWidth.
''' </summary>
Private _maxWidth As Integer = 0
Private widthDuringDrag As Integer = 0
Private _relativeOrigin As Integer = 0
Private _vertScrollBar As Boolean = False
''' <summary>
''' False until Initialize runs. Initialize sets it from the sign of
''' unboundRelativePosition.
''' </summary>
Private bound As Boolean = False
Private _firstItemInLevel As Boolean = False
Private _lastItemInLevel As Boolean = False


Private cellAppearanceHolder As AppearanceHolder = Nothing
Private cellButtonAppearanceHolder As AppearanceHolder = Nothing
Private maskLiteralsAppearanceHolder As AppearanceHolder = Nothing


Private _hidden As Boolean = False

#Region "NAS 6.2 Extender Property"

Private _autoSizeMode As ColumnAutoSizeMode

#End Region ' NAS 6.2 Extender Property

Private _header As ColumnHeader = Nothing

' Linked Column
' 
#Region "NAS 6.3 Linked Column"

Private prevLinkedColumn As UltraGridColumn = Nothing
Private nextLinkedColumn As UltraGridColumn = Nothing
Friend isSynchronized As Boolean = False
Friend synchronizedWidth As Integer = 0

#End Region ' NAS 6.3 Linked Column

    Private valueListId As Integer = 0
    Private valueListControlName As String = Nothing

Private _unboundRelativePosition As Integer = 0
' ------------------------------------------------------------------------------------
Private _groupId As Integer = 0
''' <summary>
''' -1 is the value the constructors pass when no position in a group is given.
''' </summary>
Private _indexInGroup As Integer = -1
' Cached card label size so the card label height isn't recalculated every time
' it's needed.
' 
Private cachedCardLabelSize As Size = Size.Empty

' Cached CellWidthDefault for performance.
'
Private cachedCellWidthDefault As Integer = 0
' ------------------------------------------------------------------------------------


    Private _allowRowFiltering As DefaultableBoolean = DefaultableBoolean.Default

' ------------------------------------------------------------------------------------
Private _allowRowSummaries As AllowRowSummaries = AllowRowSummaries.Default

' ------------------------------------------------------------------------------------

Private _editorOwnerInfo As EmbeddableEditorOwnerInfo = Nothing

Private embeddableEditor As EmbeddableEditorBase = Nothing		


' Keeps track of the existing control on the CELL editor if there is one.
' At creation time this is set to null.  After that it is nonnull if
' a control currently exists on the cell editor
'
    Private _editorControl As System.Windows.Forms.Control = Nothing

Private lastEmbeddableEditor As EmbeddableEditorBase = Nothing

Private defaultEditorWithCombo As EditorWithCombo = Nothing
Private defaultEditorDirtyFlag As Boolean = True

Friend verifyEditorVersionNumber As Integer = 0

#Region "NAS 5.2 Filter Row/Extension of UltraCalc"

' The editor control name. This editor is searched in the form the grid is on and
' attached to the element. It can live in any ui-element tree though. For example,
' they can dock it on a pane and the grid's control can live in a tab page within that
' pane or the two could live in separate panes and so on..
'
Private editorControlName As String = Nothing

#End Region ' NAS 5.2 Filter Row/Extension of UltraCalc

    ' Version number for the element caches. This is used to 
    ' detect when ColumnChooserListItemElements should be re-created
    Private _cellChildElementsCacheVersion As Integer = 0


    Private _shouldCheckForImageCellValue As Boolean = True

    Private cachedIsChaptered As Boolean = False

    ' Enable/Disable MaskInput properties based on the UseEditorMaskSettings flag

    ' Support for showing inking button
    Private _showInkButton As ShowInkButton = ShowInkButton.Default

    ' Calculating text
    Private _showCalculatingText As DefaultableBoolean = DefaultableBoolean.Default



    ' Excel Formula Support
    Private formulaErrorAppearanceHolder As AppearanceHolder = Nothing


    Private inValueListSet As Boolean = False

#Region "IMergedCellOwner.CellAppearanceHolder"

    Private mergedCellAppearanceHolder As AppearanceHolder = Nothing
    Private _mergedCellStyle As MergedCellStyle = MergedCellStyle.Default
    Private _mergedCellEvaluationType As MergedCellEvaluationType = MergedCellEvaluationType.Default
    Private _mergedCellContentArea As MergedCellContentArea = MergedCellContentArea.Default

#End Region ' IMergedCellOwner.CellAppearanceHolder

    Private _supportDataErrorInfo As DefaultableBoolean = DefaultableBoolean.Default

#Region "_FilterRowColumn"

    Private _filterEvaluationTrigger As FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.Default
    Private _filterOperandStyle As FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default
    Private _filterOperatorDefaultValue As FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
    Private _filterOperatorDropDownItems As FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default
    Private _filterOperatorLocation As FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default
    Private filterCellAppearanceHolder As AppearanceHolder = Nothing
    Private filterOperatorAppearanceHolder As AppearanceHolder = Nothing


#Region "FilterOperatorProperty Caching"

    ' Cache "default" FilterOperator properties so we don't have to compute them every time
    Private cachedDefaultFilterOperatorDefaultValue As FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
    Private cachedDefaultFilterOperatorDropDownItems As FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default
    Private cachedDefaultFilterOperandStyle As FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default
    Private cachedDefaultFilterOperatorLocation As FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default

#End Region  'FilterOperatorProperty Caching

    Private _filterComparisonType As FilterComparisonType = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default

    Private _filterClearButtonVisible As DefaultableBoolean = DefaultableBoolean.Default

    Private verifiedFilterRowCacheVersion As Integer = -1

#End Region  'FilterRowColumn

    ' Cached DataColumn used by GetPropertyDescriptorDataColumnHelper.
    '
    Private cachedDataColumn_lastPropDesc As PropertyDescriptor = Nothing
    Private cachedDataColumn As DataColumn = Nothing

    Private valueConstraint As ValueConstraint = Nothing


    Private verifiedColumnHeaderHeightVersionNumber As Integer = 0

    Private _sortComparisonType As SortComparisonType = SortComparisonType.Default

#Region "Cell and SelectedCell Appearance Cache"

Private cellAppearanceCacheSequence As Integer = 0
Private selectedCellAppearanceCacheSequence As Integer = 0
Private cellAppearanceCache As AppearanceCache = Nothing
Private selectedCellAppearanceCache As AppearanceCache = Nothing

''' <summary>
''' Returns True only when appData has been filled from the appearance stored during the
''' current draw pass. On False the caller must resolve the appearance itself. Selected and
''' unselected cells have separate caches because they resolve differently.
''' </summary>
Friend Function GetCachedCellAppearance(ByVal selected As Boolean, ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext) As Boolean
' The cache is only valid while the layout is drawing. It is also skipped whenever the
' bit tested here is still unresolved, so that property always goes through normal
' resolution.
If Not Me.Layout.IsDrawing OrElse _
0L <> (CLng(context.UnresolvedProps) And 68719476736L) Then
Return False
End If

If selected Then
' The stored sequence must equal the layout's current DrawSequence. Data from an
' earlier pass is ignored without being cleared, so a new pass invalidates every
' column's cache at once.
If Me.selectedCellAppearanceCacheSequence <> Me.Layout.DrawSequence Then
	Return False
Else
	' When UnresolvedProps equals exactly this mask, the cached data replaces
	' appData whole and nothing is left to resolve. Any other set of flags merges
	' in only the properties still unresolved, which keeps values the caller
	' already has.
	If 17179869183L = CLng(context.UnresolvedProps) Then
		appData = Me.selectedCellAppearanceCache.data
		context.UnresolvedProps = 0
	Else
		AppearanceData.Merge( appData, Me.selectedCellAppearanceCache.data, context.UnresolvedProps )
	End If
End If
Else
' Same sequence rule as for selected cells, using the separate unselected cache.
If Me.cellAppearanceCacheSequence <> Me.Layout.DrawSequence Then
	Return False
Else
	If 17179869183L = CLng(context.UnresolvedProps) Then
		appData = Me.cellAppearanceCache.data
		context.UnresolvedProps = 0
	Else
		AppearanceData.Merge( appData, Me.cellAppearanceCache.data, context.UnresolvedProps )
	End If
End If
End If

Return True
End Function

''' <summary>
''' Stores appData as the appearance for every cell of this column in the current draw pass,
''' one copy for selected cells and one for unselected. Outside drawing nothing is stored,
''' which matches GetCachedCellAppearance refusing to read then.
''' </summary>
Friend Sub SetCachedCellAppearance(ByVal selected As Boolean, ByRef appData As AppearanceData)
If Not Me.Layout.IsDrawing Then
Return
End If

If selected Then
' The cache object is allocated on first use and kept afterwards. Only the data
' and the sequence change on later passes.
If Nothing Is Me.selectedCellAppearanceCache Then
	Me.selectedCellAppearanceCache = New AppearanceCache()
End If

Me.selectedCellAppearanceCache.data = appData
' Recording the sequence is what makes the stored data readable. It must be set
' after the data so the pair stays consistent.
Me.selectedCellAppearanceCacheSequence = Me.Layout.DrawSequence
Else
If Nothing Is Me.cellAppearanceCache Then
	Me.cellAppearanceCache = New AppearanceCache()
End If

Me.cellAppearanceCache.data = appData
Me.cellAppearanceCacheSequence = Me.Layout.DrawSequence
End If
End Sub

''' <summary>
''' Drops both caches. The next SetCachedCellAppearance allocates them again. Until then, if
''' the sequence still matches, GetCachedCellAppearance would read through Nothing.
''' </summary>
Friend Sub ClearDrawCache()
Me.cellAppearanceCache = Nothing
Me.selectedCellAppearanceCache = Nothing
End Sub

''' <summary>
''' Call this when font-dependent measurements may be stale. Zero and Size.Empty make
''' CellWidthDefault and the card label size measure again on next use.
''' </summary>
Friend Sub ClearFontCache()
Me.cachedCardLabelSize = Size.Empty
Me.cachedCellWidthDefault = 0

'Reset the list of cells that has been measured
If Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing AndAlso Not Me._band.Layout.ColScrollRegions Is Nothing Then
' Marks the grid element and column metrics dirty so widths that came from the old
' measurements are recalculated.
Me.Band.Layout.DirtyGridElement(True)

            Me._band.Layout.ColScrollRegions.DirtyMetrics()
        End If
    End Sub

#End Region ' Cell and SelectedCell Appearance Cache

#Region "Caching Value Related to GrandVersion_CellDisplayStyle"

    Private verifiedGrandVersion_CellDisplayStyle As Integer = 0

    Private cachedColumnCellDisplayStyle As CellDisplayStyle = CellDisplayStyle.Default

#End Region	            'Caching value related to Grand Version CellDisplayStyle

#End Region    ' Member Variables

#Region "Constructors"

''' <summary>
''' Do not use this constructor.
''' </summary>
''' <remarks>
''' <br /><b>Note:</b> This constructor is intended to provide support for the visual studio 
''' designer and for deserialization. Using this constructor will yield an invalid column object
''' which should only be used by the designer framework. Programatic creation of columns is 
''' unsupported.</remarks>
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Sub New(ByVal key As String)
' Runs Initialize with -1 as unboundRelativePosition, so this column is marked as
' bound.
MyBase.New(key)
'Column should set up to maintain all information for displaying one column of data.
        Me.Initialize(-1, 0, -1, 0, -1, SortIndicator.None, False, Nothing)
    End Sub

''' <summary>
''' Do not use this constructor.
''' </summary>
''' <remarks>
''' <br /><b>Note:</b> This constructor is intended to provide support for the visual studio 
''' designer and for deserialization. Using this constructor will yield an invalid column object
''' which should only be used by the designer framework. Programatic creation of columns is 
''' unsupported.</remarks>
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Sub New(ByVal key As String, _
                   ByVal unboundRelativePosition As Integer)
        MyBase.New(key)
'Column should set up to maintain all information for displaying one column of data.
        Me.Initialize(unboundRelativePosition, 0, -1, 0, -1, SortIndicator.None, False, Nothing)
    End Sub

''' <summary>
''' Do not use this constructor.
''' </summary>
''' <remarks>
''' <br /><b>Note:</b> This constructor is intended to provide support for the visual studio 
''' designer and for deserialization. Using this constructor will yield an invalid column object
''' which should only be used by the designer framework. Programatic creation of columns is 
''' unsupported.</remarks>
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Sub New(ByVal key As String, _
                    ByVal unboundRelativePosition As Integer, _
                    ByVal valueListLink As Object)

        MyBase.New(key)
'Column should set up to maintain all information for displaying one column of data.
        Me.Initialize(unboundRelativePosition, 0, -1, 0, -1, SortIndicator.None, False, valueListLink)
    End Sub

''' <summary>
''' Do not use this constructor.
''' </summary>
''' <remarks>
''' <br /><b>Note:</b> This constructor is intended to provide support for the visual studio 
''' designer and for deserialization. Using this constructor will yield an invalid column object
''' which should only be used by the designer framework. Programatic creation of columns is 
''' unsupported.</remarks>
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Sub New(ByVal key As String, _
                    ByVal unboundRelativePosition As Integer, _
                            ByVal valueListLink As Object, _
                            ByVal groupId As Integer, _
                            ByVal indexInGroup As Integer, _
                            ByVal level As Integer)
        MyBase.New(key)
        ' Sort index -1 and SortIndicator.None mean the column starts unsorted.
        Me.Initialize(unboundRelativePosition, groupId, indexInGroup, level, -1, SortIndicator.None, False, valueListLink)
    End Sub

''' <summary>
''' Do not use this constructor.
''' </summary>
''' <remarks>
''' <br /><b>Note:</b> This constructor is intended to provide support for the visual studio 
''' designer and for deserialization. Using this constructor will yield an invalid column object
''' which should only be used by the designer framework. Programatic creation of columns is 
''' unsupported.</remarks>
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer, _
                                            ByVal valueListLink As Object, _
                                            ByVal sortIndex As Integer, _
                                            ByVal sortIndicator As SortIndicator, _
                                            ByVal isGroupByColumn As Boolean)
        MyBase.New(key)
'Column should set up to maintain all information for displaying one column of data.
        Me.Initialize(unboundRelativePosition, 0, -1, 0, sortIndex, sortIndicator, isGroupByColumn, valueListLink)
    End Sub

''' <summary>
''' Do not use this constructor.
''' </summary>
''' <remarks>
''' <br /><b>Note:</b> This constructor is intended to provide support for the visual studio 
''' designer and for deserialization. Using this constructor will yield an invalid column object
''' which should only be used by the designer framework. Programatic creation of columns is 
''' unsupported.</remarks>
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer, _
                                            ByVal valueListLink As Object, _
                                            ByVal groupId As Integer, _
                                            ByVal indexInGroup As Integer, _
                                            ByVal level As Integer, _
                                            ByVal sortIndex As Integer, _
                                            ByVal sortIndicator As SortIndicator, _
                                            ByVal isGroupByColumn As Boolean)
        MyBase.New(key)
        Me.Initialize(unboundRelativePosition, groupId, indexInGroup, level, sortIndex, sortIndicator, isGroupByColumn, valueListLink)
    End Sub

''' <summary>
''' Internal constructor
''' </summary>
''' <param name="band">The band to which the column is to be contained in. The key of the column is set to the column index.</param>
Friend Sub New(ByVal band As UltraGridBand)

        ' _band must be set before Header is touched. The header is created here with this
        ' column as its owner, and Reset below also goes through band-dependent members.
        Me._band = band

' Set the SetInBeforePosChanged flag on the column header to false.
' 
Me.Header.SetInBeforePosChanged( False )

        ' Reset puts every property at its default, so a column built for a band starts from a
        ' known state.
        Me.Reset()

    End Sub

''' <summary>
''' Internal constructor
''' </summary>
''' <param name="band">The band to which the column is to be contained in</param>
''' <param name="key">The key of the column.</param>
Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
        MyBase.New(key)
        Me._band = band

' Set the SetInBeforePosChanged flag on the column header to false.
' 
Me.Header.SetInBeforePosChanged( False )

        Me.Reset()

    End Sub

' ------------------------------------------------------------------------------------
' Contents shared by the constructors above.
'
Private Sub Initialize(ByVal unboundRelativePosition As Integer, _
        ByVal groupId As Integer, ByVal indexInGroup As Integer, ByVal level As Integer, _
        ByVal sortIndex As Integer, ByVal sortIndicator As SortIndicator, _
        ByVal isGroupByColumn As Boolean, ByVal valueListLink As Object)

        ' Reset must come first. If it ran after the assignments below, it could overwrite the
        ' values passed in.
        Me.Reset()

Me._unboundRelativePosition = unboundRelativePosition
        ' A negative unboundRelativePosition means the column is bound. Zero or more marks an
        ' unbound column at that relative position.
        Me.bound = (unboundRelativePosition < 0)
        Me._sortIndex = sortIndex
        Me._sortIndicator = sortIndicator
        Me._isGroupByColumn = isGroupByColumn
        Me._level = level

Me._groupId = groupId
Me._indexInGroup = indexInGroup

' A string link is taken as a value list control name. Anything else is tried as an
' Int32 id, and any other type leaves valueListId at 0. Nothing leaves both unset.
If Not valueListLink Is Nothing Then
If TypeOf valueListLink Is String Then
	Me.valueListControlName = TryCast(valueListLink, String)
Else
	Try
		valueListId = DirectCast(valueListLink, Int32)
	Catch
	End Try
End If
End If
End Sub
' ------------------------------------------------------------------------------------

#End Region	' Constructors

#Region "Private or Friend Properties"

Private ReadOnly Property CloneData() As ColumnCloneData
Get
Return Me._cloneData
End Get
End Property

' --------------------------------------------------------------------------
Friend ReadOnly Property SortIndex() As Integer
Get
Return Me._sortIndex
End Get
End Property

Friend ReadOnly Property GroupId() As Integer
Get
Return Me._groupId
End Get
End Property

Friend ReadOnly Property IndexInGroup() As Integer
Get
Return Me._indexInGroup
End Get
End Property

' Returns the column in the band that got cloned to produce this column.
'
    Friend ReadOnly Property ClonedFromColumn() As UltraGridColumn
        Get
            ' Nothing when this column was not produced by cloning.
            If Me._cloneData Is Nothing Then
                Return Nothing
            End If

            Return _cloneData.clonedFromCol
        End Get
    End Property
#End Region	'Private or Friend Properties

    ' Release resources taken by column.
    '
    Protected Overrides Sub OnDispose()
        ' For every sub-object, the change handler is removed before the object is reset or
        ' disposed. This keeps any change raised during teardown from being forwarded by a
        ' column that is going away. The field is then cleared so nothing else reaches it
        ' through this column.
        If Not Me._header Is Nothing Then
            RemoveHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me._header.Dispose()
            Me._header = Nothing
        End If

        If Not Me.cellAppearanceHolder Is Nothing Then
            RemoveHandler Me.cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.cellAppearanceHolder.Reset()
            Me.cellAppearanceHolder = Nothing
        End If

        If Not Me.maskLiteralsAppearanceHolder Is Nothing Then
            RemoveHandler Me.maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.maskLiteralsAppearanceHolder.Reset()
            Me.maskLiteralsAppearanceHolder = Nothing
        End If

        If Not Me.cellButtonAppearanceHolder Is Nothing Then
            RemoveHandler Me.cellButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.cellButtonAppearanceHolder.Reset()
            Me.cellButtonAppearanceHolder = Nothing
        End If

        If Me.formulaErrorAppearanceHolder IsNot Nothing Then
            RemoveHandler Me.formulaErrorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.formulaErrorAppearanceHolder.Reset()
            Me.formulaErrorAppearanceHolder = Nothing
        End If

        If Me.mergedCellAppearanceHolder IsNot Nothing Then
            RemoveHandler Me.mergedCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.mergedCellAppearanceHolder.Reset()
            Me.mergedCellAppearanceHolder = Nothing
        End If

        ' Dispose the FilterRowArea objects
        If Me.filterCellAppearanceHolder IsNot Nothing Then
            RemoveHandler Me.filterCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.filterCellAppearanceHolder.Reset()
            Me.filterCellAppearanceHolder = Nothing
        End If
        If Me.filterOperatorAppearanceHolder IsNot Nothing Then
            RemoveHandler Me.filterOperatorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.filterOperatorAppearanceHolder.Reset()
            Me.filterOperatorAppearanceHolder = Nothing
        End If

        ' The value list is only detached here: its handler is removed and the constraint's
        ' Enumeration is cleared. The list itself is not disposed.
        Dim vl As ValueList = Nothing

        If Not Me.valueConstraint Is Nothing Then
            vl = TryCast(Me.valueConstraint.Enumeration, ValueList)
        End If


        If Not vl Is Nothing Then
            RemoveHandler vl.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Me.valueConstraint.Enumeration = Nothing

        End If

        ' The default combo editor is disposed here, so nothing else may keep using it after
        ' this column is disposed.
        If Not Me.defaultEditorWithCombo Is Nothing Then
            Me.defaultEditorWithCombo.Dispose()
            Me.defaultEditorWithCombo = Nothing
        End If

        If Not Me._rowLayoutColumnInfo Is Nothing Then
            RemoveHandler Me._rowLayoutColumnInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Me._rowLayoutColumnInfo = Nothing
        End If

        ' Clears the editor control through the same path used when it is set, so any wiring
        ' to the old control is undone there.
        Me.InternalSetEditorControl(Nothing)

        ' The base class cleanup runs last, after all of this column's own sub-objects are
        ' released.
        MyBase.OnDispose()
    End Sub 'Dispose

    ''' <summary>
    ''' An unbound column, a column with a group, or one with a nonzero group id is always
    ''' serialized. A bound column is serialized only when at least one listed property differs
    ''' from its default. When a new serialized property is added, add its ShouldSerialize call
    ''' here too. Otherwise a bound column whose only change is that property will not be
    ''' written.
    ''' </summary>
    Protected Friend Function ShouldSerialize() As Boolean

        Return Not Me.IsBound OrElse Not Me._group Is Nothing OrElse (0 <> Me._groupId) OrElse _
            ( _
                Me.ShouldSerializeCellActivation() OrElse _
                Me.ShouldSerializeAutoEdit() OrElse _
                Me.ShouldSerializeAutoSizeEdit() OrElse _
                Me.ShouldSerializeButtonDisplayStyle() OrElse _
                Me.ShouldSerializeCharacterCasing() OrElse _
                Me.ShouldSerializeCellMultiLine() OrElse _
                Me.ShouldSerializeColSpan() OrElse _
                Me.ShouldSerializeDataType() OrElse _
                Me.ShouldSerializeMaxLength() OrElse _
                Me.ShouldSerializeHeader() OrElse _
                Me.ShouldSerializeHidden() OrElse _
                Me.ShouldSerializeKey() OrElse _
                Me.ShouldSerializeLevel() OrElse _
                Me.ShouldSerializeLockedWidth() OrElse _
                Me.ShouldSerializeMaskClipMode() OrElse _
                Me.ShouldSerializeMaskDataMode() OrElse _
                Me.ShouldSerializeMaskDisplayMode() OrElse _
                Me.ShouldSerializeMaskInput() OrElse _
                Me.ShouldSerializeMinWidth() OrElse _
                Me.ShouldSerializeMaxWidth() OrElse _
                Me.ShouldSerializeNullable() OrElse _
                Me.ShouldSerializePromptChar() OrElse _
                Me.ShouldSerializePadChar() OrElse _
                Me.ShouldSerializeProportionalResize() OrElse _
                Me.ShouldSerializeSortIndicatorInternal() OrElse _
                Me.ShouldSerializeStyle() OrElse _
                Me.ShouldSerializeTabStop() OrElse _
                Me.ShouldSerializeTag() OrElse _
                Me.ShouldSerializeValueList() OrElse _
                Me.ShouldSerializeVertScrollBar() OrElse _
                Me.ShouldSerializeFormat() OrElse _
                Me.ShouldSerializeWidth() OrElse _
                Me.ShouldSerializeAllowGroupBy() OrElse _
                Me.ShouldSerializeIsGroupByColumn() OrElse _
                Me.ShouldSerializeMaskLiteralsAppearance() OrElse _
                Me.ShouldSerializeCellAppearance() OrElse _
                Me.ShouldSerializeNullText() OrElse _
                Me.ShouldSerializeHiddenWhenGroupBy() OrElse _
                Me.ShouldSerializeMinValue() OrElse _
                Me.ShouldSerializeMaxValue() OrElse _
                Me.ShouldSerializeAllowRowFiltering() OrElse _
                Me.ShouldSerializeAllowRowSummaries() OrElse _
                Me.ShouldSerializeEditorControl() OrElse _
                Me.ShouldSerializeRowLayoutColumnInfo() OrElse _
                Me.ShouldSerializeCellDisplayStyle() OrElse _
                Me.ShouldSerializeDefaultCellValue() OrElse _
                Me.ShouldSerializeUseEditorMaskSettings() OrElse _
                Me.ShouldSerializeShowInkButton() OrElse _
                Me.ShouldSerializeShowCalculatingText() OrElse _
                Me.ShouldSerializeFormula() OrElse _
                Me.ShouldSerializeFormulaErrorAppearance() OrElse _
                Me.ShouldSerializeFormulaErrorValue() OrElse _
                Me.ShouldSerializeMergedCellAppearance() OrElse _
                Me.ShouldSerializeMergedCellContentArea() OrElse _
                Me.ShouldSerializeMergedCellStyle() OrElse _
                Me.ShouldSerializeMergedCellEvaluationType() OrElse _
                Me.ShouldSerializeSupportDataErrorInfo() OrElse _
                Me.ShouldSerializeFilterEvaluationTrigger() OrElse _
                Me.ShouldSerializeFilterOperandStyle() OrElse _
                Me.ShouldSerializeFilterOperatorDefaultValue() OrElse _
                Me.ShouldSerializeFilterOperatorDropDownItems() OrElse _
                Me.ShouldSerializeFilterOperatorLocation() OrElse _
                Me.ShouldSerializeFilterCellAppearance() OrElse _
                Me.ShouldSerializeFilterOperatorAppearance() OrElse _
                Me.ShouldSerializeFilterComparisonType() OrElse _
                Me.ShouldSerializeFilterClearButtonVisible() OrElse _
                Me.ShouldSerializeMinLength() OrElse _
                Me.ShouldSerializeMaxValueExclusive() OrElse _
                Me.ShouldSerializeMinValueExclusive() OrElse _
                Me.ShouldSerializeRegexPattern() OrElse _
                Me.ShouldSerializeGroupByMode() OrElse _
                Me.ShouldSerializeSortComparisonType() _
            )

    End Function 'ShouldSerialize

<EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Overloads Sub Reset()
Me.ResetCellActivation()
        Me.ResetAutoEdit()
        Me.ResetAutoSizeEdit()
        Me.ResetButtonDisplayStyle()
        Me.ResetCharacterCasing()
        Me.ResetCellAppearance()
        Me.ResetCellMultiLine()
        Me.ResetColSpan()
        Me.ResetDataType()
Me.ResetMaxLength()
        Me.ResetHeader()
        Me.ResetHidden()
        Me.ResetLevel()
        Me.ResetLockedWidth()
        Me.ResetMaskClipMode()
        Me.ResetMaskDataMode()
        Me.ResetMaskDisplayMode()
        Me.ResetMaskInput()
        Me.ResetMaxWidth()
        Me.ResetMinWidth()
        Me.ResetNullable()
        Me.ResetPromptChar()
        Me.ResetPadChar()
        Me.ResetProportionalResize()
        Me.ResetSortIndicator()
        Me.ResetStyle()
        Me.ResetTabStop()
        Me.ResetValueList()
        Me.ResetVertScrollBar()
        Me.ResetWidth()
        Me.ResetFormat()
        Me.ResetAllowGroupBy()
        Me.ResetIsGroupByColumn()

        Me.ResetMaskLiteralsAppearance()
        Me.ResetHiddenWhenGroupBy()
        Me.ResetNullText()
        ResetMinValue()
        ResetMaxValue()
        ResetAllowRowFiltering()
Me.ResetAllowRowSummaries()
        Me.ResetEditor()
        Me.ResetEditorControl()

Me.ResetRowLayoutColumnInfo()

        Me.ResetCellDisplayStyle()
        Me.ResetDefaultCellValue()
        Me.ResetUseEditorMaskSettings()

        ' Support for showing inking button
        Me.ResetShowInkButton()

        ' Calculating text
        Me.ResetShowCalculatingText()

        ' Excel Formula Support
        Me.ResetFormulaErrorAppearance()
        Me.ResetFormula()
        Me.ResetFormulaErrorValue()

        Me.ResetMergedCellAppearance()
        Me.ResetMergedCellContentArea()
        Me.ResetMergedCellStyle()
        Me.ResetMergedCellEvaluationType()

        Me.ResetSupportDataErrorInfo()

#Region "_FilterRowColumn"

        Me.ResetFilterEvaluationTrigger()
        Me.ResetFilterOperandStyle()
        Me.ResetFilterOperatorDefaultValue()
        Me.ResetFilterOperatorDropDownItems()
        Me.ResetFilterOperatorLocation()
        Me.ResetFilterCellAppearance()
        Me.ResetFilterOperatorAppearance()
        Me.ResetFilterComparisonType()
        Me.ResetFilterClearButtonVisible()

#End Region  'FilterRowColumn

        Me.ResetMinLength()
        Me.ResetMaxValueExclusive()
        Me.ResetMinValueExclusive()
        Me.ResetRegexPattern()
        ' Assigning Nothing to the flags enum clears it to zero, meaning no XSD constraints
        ' are recorded.
        Me.XsdSuppliedConstraints = Nothing
        Me.ResetGroupByMode()
        Me.ResetSortComparisonType()
    End Sub 'Reset


#Region "Band Property"
    ' The band to which this column belongs to.
    '
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Default")> _
    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me._band
        End Get
    End Property

    ' Returns the ColumnsCollection associated with the column.
    '
    Friend ReadOnly Property ParentCollection() As ColumnsCollection
        Get
            ' A column not yet attached to a band has no parent collection.
            If Me.Band Is Nothing Then
                Return Nothing
            End If
            Return Me.Band.Columns
        End Get
    End Property
#End Region 'Band Property

#Region "Hidden Property"

    ''' <summary>
    ''' The returned value can differ from the stored flag. Chaptered columns always read as
    ''' hidden. In outlook group-by view, a group-by column follows HiddenWhenGroupBy, or the
    ''' band's resolved setting when that is Default.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_Hidden"), LocalizedCategory("LC_Appearance")> _
    Public Property Hidden() As Boolean

        Get
            ' Chaptered columns are always hidden
            If Me.IsChaptered Then
                Return True
            End If

            ' Check to see if the column is the last group-by column in outlook group by view style.
            ' If so then we have to return false since for outlook view style, its group-by row will
            ' hide the last column.
            '
            If Not Me._band Is Nothing AndAlso Me.IsGroupByColumn AndAlso _
                ViewStyleBand.OutlookGroupBy = Me.Band.Layout.ViewStyleBand Then
                Dim hiddenForOutlookGroupBy As Boolean = False
                Select Case Me._hiddenWhenGroupBy
                    Case DefaultableBoolean.True
                        hiddenForOutlookGroupBy = True
                    Case DefaultableBoolean.False
                        hiddenForOutlookGroupBy = False
                    Case Else
                        ' Use the band's GroupByColumnsHiddenResolved property to figure
                        ' out whether we need to turn the flag on or off.
                        '
                        hiddenForOutlookGroupBy = DefaultableBoolean.True = Me.Band.GroupByColumnsHiddenResolved
                End Select
                If hiddenForOutlookGroupBy Then
                    ' The last group-by column stays visible when no other column is visible,
                    ' so the band is never left with nothing shown. Any other hidden group-by
                    ' column reads as hidden.
                    If Me Is Me._band.SortedColumns.LastGroupByColumn AndAlso _
                        Not Me._band.Columns.AreThereAnyOtherVisibleColumns(Me) Then

                        ' In outlook group-by mode, the last group-by column only
                        ' gets hidden if there are any other visible columns other
                        ' than that column.

                        Return False
                    End If

                    Return True
                End If
            End If

            Return _hidden
        End Get

        Set(ByVal Value As Boolean)
            ' The setter compares against the stored flag, not against the resolved getter
            ' value. Setting a value the getter already reports can therefore still raise a
            ' change.
            If (_hidden <> Value) Then

                ' Do not allow a chaptered column to be shown
                If Me.IsChaptered AndAlso Not Value Then
                    Throw New System.NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_65"))
                End If

                _hidden = Value

                ' The row layout's cached info depends on which columns are visible, so it is
                ' dirtied only when that layout is in use.
                If Me.Band IsNot Nothing AndAlso Me.Band.UseRowLayoutResolved Then
                    Me.Band.DirtyRowLayoutCachedInfo()
                End If

                ' Fixed row headers and footers
                If Not Me.Band Is Nothing Then
                    Me.Band.BumpFixedHeadersVerifyVersion()
                End If

                Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeHidden() As Boolean
        Return _hidden
    End Function

<EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetHidden()
        ' Notifies even when the column was already visible, unlike the property setter.
        _hidden = False
Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
End Sub 'ResetHidden

#End Region 'Hidden Property

    <LocalizedDescription("LD_AppearanceCache_P_HiddenWhenGroupBy"), LocalizedCategory("LC_Display")> _
    Public Property HiddenWhenGroupBy() As DefaultableBoolean

        Get
            Return _hiddenWhenGroupBy
        End Get

        Set(ByVal Value As DefaultableBoolean)
            If (Value <> _hiddenWhenGroupBy) Then
                ' Undefined enum values are rejected, but only when the value differs from the
                ' current one.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                    Throw New System.ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_66"))
                End If
                _hiddenWhenGroupBy = Value

                ' Bump the fixed header verify version so that the 
                ' Pre/PostRowAreaLocked values can be reverified in 
                ' UltraGridLayout.VerifyFixedHeaders
                If Not Me.Band Is Nothing Then
                    Me.Band.BumpFixedHeadersVerifyVersion()
                End If

                Me.NotifyPropChange(PropertyIds.HiddenWhenGroupBy, Nothing)
            End If
        End Set
    End Property

Public Sub ResetHiddenWhenGroupBy()
' Goes through the setter, so validation, the fixed-header version bump and the change
' notification all apply.
Me.HiddenWhenGroupBy = DefaultableBoolean.Default
End Sub 'Reset

#Region "Header Property"

    ' This is a deferred object. So just make sure to allocate already.

    <LocalizedCategory("LC_Default"), LocalizedDescription("LD_AppearanceCache_P_Header"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Header() As ColumnHeader
        Get
            ' Created on first access and hooked up for change notification. Code that must
            ' not create it should check IsHeaderAllocated or _header instead.
            If Me._header Is Nothing Then
                Me._header = New ColumnHeader(Me)
                AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._header
        End Get
    End Property

    Friend ReadOnly Property IsHeaderAllocated() As Boolean
        Get
            Return Not (Nothing Is Me._header)
        End Get
    End Property

    Protected Function ShouldSerializeHeader() As Boolean
        ' Reads the field, not the property, so checking for serialization never allocates a
        ' header.
        Return Not Me._header Is Nothing AndAlso Me._header.ShouldSerialize()
    End Function 'ShouldSerialize

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetHeader()
        ' A header that was never created is already at its defaults, so it is not allocated
        ' just to reset it.
        If Not Me._header Is Nothing Then
            Me._header.Reset()
        End If
    End Sub 'Reset

#End Region 'Header Property

    ''' <summary>
    ''' Default cell width in pixels, measured from sample text chosen by DataType and the
    ''' resolved cell font. The result is cached unclamped, and min and max width are applied on
    ''' every read, so changing those limits needs no re-measure. MinWidth is checked first, so
    ''' when it exceeds MaxWidth a value below MinWidth returns MinWidth.
    ''' </summary>
    Friend ReadOnly Property CellWidthDefault() As Integer
        Get
' If we have already calculated the CellWidthDefault then just return
' that cached value now. Otherwise below code runs through the process
' of measuring the text in the cells which is slow.
'
Me.Band.ValidateColumnCardFontCache()
' A cached value greater than zero is reused as is. Measuring text is slow.
If Me.cachedCellWidthDefault > 0 Then
	' If minimum width or maxiumum width is present, make sure to
	' check to see if CellWidthDefault is within the constraints
	' specified by the minimum and maximum width.
	'
	If Me._minWidth > 0 AndAlso Me.cachedCellWidthDefault < Me._minWidth Then Return Me._minWidth
	If Me._maxWidth > 0 AndAlso Me.cachedCellWidthDefault > Me._maxWidth Then Return Me._maxWidth

	Return Me.cachedCellWidthDefault
End If

            ' With no grid there is nothing to measure against. 100 is returned and not
            ' cached, so the width is measured once a grid exists.
            If Me.Layout.Grid Is Nothing Then Return 100

            Dim fontData As New AppearanceData

            ' Set the flags for the props that we are after
            Dim flags As AppearancePropFlags = CType(65011720L, AppearancePropFlags)

            Dim resolveContext As ResolveAppearanceContext = New ResolveAppearanceContext(GetType(UltraGridCell), flags)
            ' Resolves as a plain cell only.
            resolveContext.IsCellOnly = True
            ResolveAppearance(fontData, resolveContext)

            ' Optimization: If the DataType is better known then calculate width based on that
            Dim s As String = Nothing
            ' Each sample string stands for a typical value of its data type. Types not listed
            ' fall back to the general sample at the end.
            If Me.DataType Is GetType(System.String) Then
                s = "One sample string"
            ElseIf Me.DataType Is GetType(DateTime) Then
                s = "23_23_2002"
            ElseIf Me.DataType Is GetType(Boolean) Then
                s = "false"
            ElseIf Me.DataType Is GetType(Int32) OrElse Me.DataType Is GetType(Single) OrElse Me.DataType Is GetType(UInt32) Then
                s = "3,456,789"
            ElseIf Me.DataType Is GetType(Int64) OrElse Me.DataType Is GetType(UInt64) OrElse _
                Me.DataType Is GetType(Double) OrElse Me.DataType Is GetType(Decimal) Then
                s = "1,123,456,789"
            ElseIf Me.DataType Is GetType(Int16) OrElse Me.DataType Is GetType(UInt16) Then
                s = "-13,456"
            ElseIf Me.DataType Is GetType(Byte) OrElse Me.DataType Is GetType(SByte) OrElse Me.DataType Is GetType(Char) Then
                s = "W"
            ElseIf Me.DataType Is GetType(Guid) Then
                s = "{C0E65F47-F307-41d7-ADB3-04CA00C01F10}"
            ElseIf GetType(Color) Is Me.DataType Then
                s = "(255, 255, 255)"
            Else
                ' Default to this chance of 3 W's and a g
                s = "WWWg"
            End If

            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleCellResolved)

            ' Text width plus border, padding and spacing on both sides. For example, text 60
            ' wide with border 1, padding 2 and spacing 0 gives 60 + 2 * (1 + 2 + 0) = 66.
            Me.cachedCellWidthDefault = _
                Me.Layout.CalculateFontSize(fontData, s).Width + (2 * (borderThickness + Me._band.CellPaddingResolved + Me._band.CellSpacingResolved))

            ' Adjust width if the column's style is one that's going to display a button.
            '
            Select Case Me.GetStyleResolved(Nothing)
                ' These styles draw a button in the cell, so room is added for it. With a
                ' scroll bar width of 17, the 66 from above becomes 66 + 17 + 3 = 86.
                Case ColumnStyle.DropDown, ColumnStyle.DropDownValidate, ColumnStyle.DropDownList, ColumnStyle.EditButton, ColumnStyle.DropDownCalendar
                    Me.cachedCellWidthDefault += SystemInformation.VerticalScrollBarWidth + 3
            End Select

            ' If the grid is in design mode then use height of the control in design mode, because if we use full grid hight and
            ' have one band the use of vertical scrollbar can not be delected.
            '
            If Not (Me.Layout.Grid Is Nothing) AndAlso TypeOf Me.Layout.Grid Is UltraGrid AndAlso Not Me.Layout.Grid.ControlForGridDisplay Is Nothing AndAlso Me.Layout.Grid.ControlForGridDisplay.Created AndAlso Me.Layout.Grid.ControlForGridDisplay.IsHandleCreated Then
                Me.cachedCellWidthDefault = System.Math.Min(Me.cachedCellWidthDefault, Me.Layout.Grid.ControlForGridDisplay.ClientRectangle.Width - 2 * Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved))
            End If

            ' Calculate the default cell width based on the min width or
            ' the max width if specified.
            '
            If Me._minWidth > 0 AndAlso Me.cachedCellWidthDefault < Me._minWidth Then
                Return Me._minWidth
            End If

            If Me._maxWidth > 0 AndAlso Me.cachedCellWidthDefault > Me._maxWidth Then
                Return Me._maxWidth
            End If

            Return Me.cachedCellWidthDefault
        End Get
    End Property

End Class 'UltraGridColumn

#End Region 'UltraGridColumn Class
