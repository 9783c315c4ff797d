' Copies one column's settings onto another: InitializeFrom calls CopyState for the scalar fields,
' then handles appearances, value lists, editors and row-layout info. Clone makes a shallow copy
' of the column and records where it came from. The column's effective editor is cached in
' lastEmbeddableEditor and guarded by defaultEditorDirtyFlag, so any change to the explicit
' editor, the editor control or copied settings must go through DirtyDefaultEditor (or set the
' flag) before the Editor getter rebuilds it. The layout-item and grid-bag members turn
' RowLayoutColumnInfo values into cell sizes, origins and spans, trimming out the space a label
' takes when it shares the cell's layout area.
#Region "Imports"

Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid.Design

#End Region ' Imports

Partial Public Class UltraGridColumn

#Region "Added for Internal Use"

#Region "InitializeFrom"

    ''' <summary>
    ''' Copies the source column's settings onto this one. The propCat flags control what is copied,
    ''' for example value lists and what the header copies. Fields that CopyState overwrites but
    ''' that this column must keep are saved first and put back afterwards. Each appearance holder
    ''' is either copied from the source or reset, so this column never keeps an appearance the
    ''' source lacks.
    ''' </summary>
    Friend Sub InitializeFrom(ByVal source As UltraGridColumn, ByVal propCat As PropertyCategories)
        ' store the current data type in case this column is bound to a property
        ' that has a type that does not match
        Dim oldDataType As System.Type = Me._dataType
        ' Saved because CopyState overwrites both flags with the source's values.
        Dim boundOriginal As Boolean = Me.bound
        Dim cachedIsChapteredOriginal As Boolean = Me.cachedIsChaptered

        ' CopyState also overwrites _dataType with source.DataType, which is why the old type was
        ' captured first.
        Me.CopyState(source)

        ' Display, print and export layouts keep this column's own bound and chaptered state. Any
        ' other layout, or a column with no band or layout, takes the source's values from
        ' CopyState.
        If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing AndAlso (Me.Band.Layout.IsDisplayLayout OrElse Me.Band.Layout.IsPrintLayout OrElse Me.Band.Layout.IsExportLayout) Then
            Me.bound = boundOriginal
            Me.cachedIsChaptered = cachedIsChapteredOriginal
        End If

        ' restore the original data type
        If boundOriginal Then
            ' Only columns that were bound before the copy get their old type back; an unbound
            ' column keeps the type copied from the source. This check does not depend on the
            ' layout kind tested above.
            Me._dataType = oldDataType
        End If

        Me._hasWidthSet = source.HasWidthSet
        Me._width = source._width

        Me._relativeOrigin = source.RelativeOrigin

        Me.Format = source._format
        Me._formatInfo = source._formatInfo
        Me.Formula = source.Formula
        Me._formulaErrorValue = source._formulaErrorValue

        ' Reset to zero on every copy rather than taken from the source.
        Me.synchronizedWidth = 0

        ' The same pattern is repeated for every appearance holder below. If the source holds an
        ' appearance, reading the public property creates this column's holder if needed, and then
        ' the values are copied into it. Otherwise a holder that this column already has is reset,
        ' so an old appearance does not survive the copy.
        If Not source.cellAppearanceHolder Is Nothing AndAlso source.cellAppearanceHolder.HasAppearance Then
            Dim a = Me.CellAppearance ' force creation if necessary
            Me.cellAppearanceHolder.InitializeFrom(source.cellAppearanceHolder)
        ElseIf Not Me.cellAppearanceHolder Is Nothing AndAlso Me.cellAppearanceHolder.HasAppearance Then
            Me.cellAppearanceHolder.Reset()
        End If

        If Not source.cellButtonAppearanceHolder Is Nothing AndAlso source.cellButtonAppearanceHolder.HasAppearance Then
            Dim a = Me.CellButtonAppearance ' force creation if necessary
            Me.cellButtonAppearanceHolder.InitializeFrom(source.cellButtonAppearanceHolder)
        ElseIf Not Me.cellButtonAppearanceHolder Is Nothing AndAlso Me.cellButtonAppearanceHolder.HasAppearance Then
            Me.cellButtonAppearanceHolder.Reset()
        End If

        If Not source.maskLiteralsAppearanceHolder Is Nothing AndAlso source.maskLiteralsAppearanceHolder.HasAppearance Then
            Dim a = Me.MaskLiteralsAppearance ' force creation if necessary
            Me.maskLiteralsAppearanceHolder.InitializeFrom(source.maskLiteralsAppearanceHolder)
        ElseIf Not Me.maskLiteralsAppearanceHolder Is Nothing AndAlso Me.maskLiteralsAppearanceHolder.HasAppearance Then
            Me.maskLiteralsAppearanceHolder.Reset()
        End If

        If Not source.formulaErrorAppearanceHolder Is Nothing AndAlso source.formulaErrorAppearanceHolder.HasAppearance Then
            Dim a = Me.FormulaErrorAppearance ' force creation if necessary
            Me.formulaErrorAppearanceHolder.InitializeFrom(source.formulaErrorAppearanceHolder)
        ElseIf Not Me.formulaErrorAppearanceHolder Is Nothing AndAlso Me.formulaErrorAppearanceHolder.HasAppearance Then
            Me.formulaErrorAppearanceHolder.Reset()
        End If

        If (Not source.mergedCellAppearanceHolder Is Nothing) AndAlso source.mergedCellAppearanceHolder.HasAppearance Then
            Dim a = Me.MergedCellAppearance ' force creation if necessary
            Me.mergedCellAppearanceHolder.InitializeFrom(source.mergedCellAppearanceHolder)
        ElseIf Not (Me.mergedCellAppearanceHolder Is Nothing) AndAlso Me.mergedCellAppearanceHolder.HasAppearance Then
            Me.mergedCellAppearanceHolder.Reset()
        End If

        If (Not source.filterCellAppearanceHolder Is Nothing) AndAlso source.filterCellAppearanceHolder.HasAppearance Then
            Dim a = Me.FilterCellAppearance ' force creation if necessary
            Me.filterCellAppearanceHolder.InitializeFrom(source.filterCellAppearanceHolder)
        ElseIf Not Me.filterCellAppearanceHolder Is Nothing AndAlso Me.filterCellAppearanceHolder.HasAppearance Then
            Me.filterCellAppearanceHolder.Reset()
        End If

        If (Not source.filterOperatorAppearanceHolder Is Nothing) AndAlso source.filterOperatorAppearanceHolder.HasAppearance Then
            Dim a = Me.FilterOperatorAppearance ' force creation if necessary
            Me.filterOperatorAppearanceHolder.InitializeFrom(source.filterOperatorAppearanceHolder)
        ElseIf Not Me.filterOperatorAppearanceHolder Is Nothing AndAlso Me.filterOperatorAppearanceHolder.HasAppearance Then
            Me.filterOperatorAppearanceHolder.Reset()
        End If

        ' The header is copied with the same category flags, so it follows the same selective
        ' rules as this column.
        Me.Header.InitializeFrom(source.Header, propCat)

        ' A bit test. For example, propCat = ValueLists Or another flag gives ValueLists after the
        ' And, so the branch runs; a propCat without that bit gives a different value and value
        ' lists are left as they are.
        If PropertyCategories.ValueLists = (PropertyCategories.ValueLists And propCat) Then

            ' With no list object on the source, only its id and control name are copied. The list
            ' is cleared so it can be looked up again from those keys.
            If source.ValueList Is Nothing Then
                Me.valueListId = source.valueListId
                Me.valueListControlName = source.valueListControlName

                ' set the columns ValueList to nothing so it will be fetched dynamically
                Me.ValueList = Nothing
            ElseIf TypeOf source.ValueList Is UltraDropDown Then
                ' If the ValueList is specified as a DDL control then simply share it
                ' instead of assigning it to this column as an inlined list.
                '
                ' set the columns ValueList to the new band's ValueList
                Me.ValueList = source.ValueList
            ElseIf TypeOf source.ValueList Is UltraCombo Then
                ' Drop-down and combo controls are shared by reference, never cloned.
                Me.ValueList = source.ValueList
            ElseIf TypeOf source.ValueList Is ValueList Then
                ' If the value list has an InternalID set and belongs to the layout's
                ' value lists, then don't make a copy of the value list and just share it.
                '
                Dim vl As ValueList = CType(source.ValueList, ValueList)
                ' A list with a non-zero InternalID that is already in this band's layout
                ' ValueLists is shared. Any other list is cloned through serialization so each
                ' column holds its own object. If cloning throws, the original is shared instead
                ' of failing the copy.
                If vl.InternalID <> 0 AndAlso Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing AndAlso Me._band.Layout.ValueLists.Contains(vl) Then
                    Me.ValueList = vl
                Else
                    ' make a copy of the ValueList
                    Try
                        Me.ValueList = CType(DisposableObject.CloneSerializableObject(vl, New Serialization.Binder()), ValueList)
                    Catch
                        ' could not clone the ValueList so share it
                        Me.ValueList = vl
                    End Try
                End If

            End If

        End If

        ' The mask string is assigned to the field, and then the cached parsed mask is cleared so
        ' it does not keep the previous MaskInput.
        Me.maskInputString = source.MaskInput

        Me.ClearCachedParsedMask()

        ' The tag is copied only when the source would serialize it; otherwise this column keeps
        ' its current tag.
        If source.ShouldSerializeTag() Then
            Me.tagValue = source.Tag
        End If

        ' The explicit editor is shared by reference. The editor control goes through
        ' InternalSetEditorControl so the Disposed handler moves to the new control.
        Me.embeddableEditor = source.embeddableEditor
        Me.InternalSetEditorControl(source._editorControl)
        Me.editorControlName = source.editorControlName

        Me.defaultAddRowCellValue = source.defaultAddRowCellValue

        Me._useEditorMaskSettings = source._useEditorMaskSettings

        Me.Constraint.InitializeFrom(source.Constraint, False)
        Me._xsdSuppliedConstraints = source._xsdSuppliedConstraints

        ' Same invalidation as DirtyDefaultEditor, except that lastEmbeddableEditor is kept and
        ' the layout is not notified. The dirty flag alone is enough to make the Editor getter
        ' resolve again.
        Me.defaultEditorDirtyFlag = True
        Me.verifyEditorVersionNumber += 1
        ' Reading RowLayoutColumnInfo creates this column's info if it is missing. When the source
        ' has none, existing info is reset rather than discarded, so layout items holding it stay
        ' valid.
        If Not source._rowLayoutColumnInfo Is Nothing Then
            Me.RowLayoutColumnInfo.InitializeFrom(source._rowLayoutColumnInfo)
        Else
            If Not Me._rowLayoutColumnInfo Is Nothing Then
                Me._rowLayoutColumnInfo.Reset()
            End If
        End If
    End Sub

#End Region ' InitializeFrom

#Region "Clone"

    ''' <summary>
    ''' Cloning a column that is itself a clone throws, because only clones carry _cloneData.
    ''' MemberwiseClone copies every field shallowly, so reference fields other than the header and
    ''' editor owner info still point to this column's objects. The owner info is cleared so the
    ''' clone creates its own on first use through EditorOwnerInfo. CloneData records the source
    ''' column and its width, visible position, group and level at the time of cloning.
    ''' </summary>
    Friend Function Clone() As Object

        If Not Me._cloneData Is Nothing Then
            Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_101"))
        End If

        Dim newCol As UltraGridColumn = DirectCast(Me.MemberwiseClone(), UltraGridColumn)

        newCol._editorOwnerInfo = Nothing
        newCol._header = Me.Header.Clone()
        ' The cloned header is re-pointed at the new column; otherwise it would still refer to
        ' this one.
        newCol._header.InitColumn(newCol)

        newCol._cloneData = New ColumnCloneData()
        newCol.CloneData.clonedFromCol = Me
        newCol.CloneData.width = Me.Width
        newCol.CloneData.visiblePosition = Me.Header.VisiblePosition
        newCol.CloneData.group = Me.Group
        newCol.CloneData.level = Me.Level

        Return newCol
    End Function

#End Region ' Clone

    ''' <summary>
    ''' Copies the simpler per-column settings, mostly straight into fields and without change
    ''' notifications. InitializeFrom runs this first and then undoes the flags and type it must
    ''' keep.
    ''' </summary>
    Private Sub CopyState(ByVal source As UltraGridColumn)

        'Copy the Minimum and Maximum Width
        Me._minWidth = source._minWidth
        Me._maxWidth = source._maxWidth

        ' A Level change notification is raised only when the value really changes.
        If Me._level <> source.Level Then
            Me._level = source.Level
            MyBase.NotifyPropChange(PropertyIds.Level)
        End If

        Me._colSpan = source.ColSpan
        Me._promptChar = source.PromptChar
        Me._padChar = source.PadChar
        Me._dataType = source.DataType
        Me._style = source.Style
        Me._autoSizeEdit = source.AutoSizeEdit
        Me.activation = source.CellActivation
        Me.CharacterCasing = source.CharacterCasing
        Me._maskClipMode = source.MaskClipMode
        Me._maskDataMode = source.MaskDataMode
        Me._maskDisplayMode = source.MaskDisplayMode
        Me._nullable = source.Nullable

        ' The sort indicator goes through its internal setter instead of the field, unlike most
        ' values here.
        Me.InternalSetSortIndicator(source.SortIndicator)
        Me._tabStop = source.TabStop
        Me._cellMultiLine = source.CellMultiLine
        Me._buttonDisplayStyle = source.ButtonDisplayStyle
        Me._autoEdit = source.AutoEdit
        Me._proportionalResize = source.ProportionalResize
        Me._hidden = source._hidden
        Me._hiddenWhenGroupBy = source.HiddenWhenGroupBy
        Me.LockedWidth = source.LockedWidth
        Me._vertScrollBar = source.VertScrollBar

        ' For unbound columns the default value is False even though their data type may be boolean,
        ' so take the source's bound flag now.
        '
        Me.bound = source.IsBound
        ' Both flags are overwritten unconditionally here; InitializeFrom restores them for
        ' display, print and export layouts.
        Me.cachedIsChaptered = source.cachedIsChaptered
        ' The group-by hierarchy version is bumped only when the group-by status actually changes
        ' and the column belongs to a band, and this happens before the new status is applied.
        If Me._isGroupByColumn <> source._isGroupByColumn AndAlso Not Me.Band Is Nothing Then
            Me.BumpGroupByHierarchyVersion()
        End If
        Me.InternalSetIsGroupByColumn(source._isGroupByColumn)
        Me._allowGroupBy = source._allowGroupBy
        Me._groupByEvaluator = source._groupByEvaluator
        Me.comparer = source.comparer
        Me._groupByComparer = source._groupByComparer
        Me._nullText = source._nullText
        Me._allowRowFiltering = source._allowRowFiltering
        Me._allowRowSummaries = source._allowRowSummaries
        Me._autoSizeMode = source._autoSizeMode
        Me._cellDisplayStyle = source._cellDisplayStyle
        Me._showInkButton = source._showInkButton
        Me._showCalculatingText = source._showCalculatingText
        Me._mergedCellContentArea = source._mergedCellContentArea
        Me._mergedCellEvaluator = source._mergedCellEvaluator
        Me._mergedCellStyle = source._mergedCellStyle
        Me._mergedCellEvaluationType = source._mergedCellEvaluationType
        Me._supportDataErrorInfo = source._supportDataErrorInfo
        Me._filterEvaluationTrigger = source._filterEvaluationTrigger
        Me._filterOperandStyle = source._filterOperandStyle
        Me._filterOperatorDefaultValue = source._filterOperatorDefaultValue
        Me._filterOperatorDropDownItems = source._filterOperatorDropDownItems
        Me._filterOperatorLocation = source._filterOperatorLocation
        Me._filterComparisonType = source._filterComparisonType
        Me._filterClearButtonVisible = source._filterClearButtonVisible
        Me._groupByMode = source._groupByMode
        Me._sortComparisonType = source._sortComparisonType
    End Sub

    ' Added method to iterate containers for named drop downs
    '
    Private Function FindDropDownFromName(ByVal ctrlName As String) As UltraDropDown
        ' Looks through the grid's form for a drop down with this name. A missing band, layout,
        ' grid or form raises an exception, which is caught, so the result is Nothing instead of
        ' an error.
        Dim dropDown As UltraDropDown = Nothing

        Try
            Dim ParentForm As Form = Me._band.Layout.Grid.FindForm()
            dropDown = SearchForDropDownWithName(ParentForm.Controls, ctrlName)
        Catch
        End Try

        Return dropDown
    End Function

    ' Iterate thru all levels of controls for a named drop down
    '
    Private Function SearchForDropDownWithName(ByVal controls As Control.ControlCollection, ByVal name As String) As UltraDropDown
        ' Depth-first search. A control that is an UltraDropDown and whose Name matches exactly
        ' (case-sensitive String.Equals) is returned at once. Any other control that has children
        ' is searched recursively, and the search stops at the first match, so the earliest match
        ' in collection order wins.
        If controls Is Nothing Then
            Return Nothing
        End If

        Dim foundDropDown As UltraDropDown = Nothing

        For Each ctrl As Control In controls
            Dim dropDown As UltraDropDown = TryCast(ctrl, UltraDropDown)
            If dropDown IsNot Nothing AndAlso ctrl.Name.Equals(name) Then
                Return dropDown
            Else
                ' See if this control defines a control collection
                Dim containerControls As Control.ControlCollection = ctrl.Controls

                ' It it does, recurse
                If containerControls.Count > 0 Then
                    foundDropDown = Me.SearchForDropDownWithName(containerControls, name)

                    ' if we found the named drop down then return it
                    If Not foundDropDown Is Nothing Then
                        Exit For
                    End If
                End If
            End If
        Next

        Return foundDropDown
    End Function

    ''' <summary>
    ''' Returns -1 for bound columns. Otherwise it is the index minus the band's bound-column count,
    ''' for example Index 7 with 5 bound columns gives 2. The result is cached so it can still be
    ''' returned when the column has no band.
    ''' </summary>
    Friend ReadOnly Property UnboundRelativePosition() As Integer
        Get
            If IsBound Then Return -1

            ' Short-circuit for the case Band is not available.
            '
            If Nothing Is Me._band Then
                Return Me._unboundRelativePosition
            End If

            Me._unboundRelativePosition = Me.Index - Me._band.Columns.BoundColumnsCount

            Return Me._unboundRelativePosition
        End Get
    End Property

#End Region ' Added for Internal Use

#Region "Editor"

    ''' <summary>
    ''' Created lazily on first read. Clone clears this field so a cloned column never shares the
    ''' original's owner info.
    ''' </summary>
    Friend ReadOnly Property EditorOwnerInfo() As EmbeddableEditorOwnerInfo
        Get
            If Me._editorOwnerInfo Is Nothing Then
                Me._editorOwnerInfo = New EmbeddableEditorOwnerInfo(Me)
            End If

            Return Me._editorOwnerInfo
        End Get
    End Property

    ''' <summary>
    ''' A per-column instance created on first use, unlike the other default editors, which come
    ''' from the layout.
    ''' </summary>
    Friend Function GetDefaultEditorWithCombo() As EditorWithCombo
        If Nothing Is Me.defaultEditorWithCombo Then Me.defaultEditorWithCombo = New EditorWithCombo()
        Return Me.defaultEditorWithCombo
    End Function

    ''' <summary>
    ''' Chooses an editor in two stages. First, an explicit style maps straight to one of the
    ''' layout's editors. If no style applies, it checks in this order: an active formula, a value
    ''' list, a mask, and finally the data type. For example, a column with no style set whose style
    ''' resolves to Edit, of type Boolean, with no value list or mask, ends up with the layout's
    ''' CheckEditor.
    ''' </summary>
    Friend Function GetDefaultEditor(ByVal row As UltraGridRow) As EmbeddableEditorBase
        Dim colDataType As Type = Me.DataType

        ' Get resolved style property based on the row passed in.
        '
        Dim rowStyle As ColumnStyle = Me.GetStyleResolved(row)

        ' If the style is not set on the column itself and resolves to Edit, then
        ' pick the editor based on the data type instead.
        '
        If ColumnStyle.Default = Me._style AndAlso ColumnStyle.Edit = rowStyle Then
            ' An Edit style that only comes from resolution is treated as Default so the data type
            ' can choose the editor; Edit set on the column itself is kept.
            rowStyle = ColumnStyle.Default
        End If

        Dim defaultEditor As EmbeddableEditorBase = Nothing

        Select Case rowStyle
            Case ColumnStyle.Edit, ColumnStyle.EditButton
                ' The mask editor is used only for single-line cells. A multi-line cell, or a cell
                ' with no mask, gets the text editor.
                If Not Me.HasMask OrElse Me.IsCellMultiLine Then
                    defaultEditor = Me.Layout.EditorWithText
                Else
                    defaultEditor = Me.Layout.EditorWithMask
                End If
            Case ColumnStyle.TriStateCheckBox
                defaultEditor = Me.Layout.CheckEditorTriState
            Case ColumnStyle.CheckBox
                defaultEditor = Me.Layout.CheckEditor
            Case ColumnStyle.DropDownCalendar
                defaultEditor = Me.Layout.DateTimeEditor
            Case Else
                ' Any other style leaves defaultEditor as Nothing and falls through to the
                ' formula, value-list and type checks. Debug builds assert that such a style is
                ' Default.
                Debug.Assert(ColumnStyle.Default = rowStyle, "Corrupt column style. Does not match any of the enum members.")
        End Select

        If Not defaultEditor Is Nothing Then Return defaultEditor

        ' Checked before value lists, so a formula column gets the text editor even when it has a
        ' value list.
        If Me.HasActiveFormula Then Return Me.Layout.EditorWithText

        If Not Me.GetValueList(row) Is Nothing Then
            defaultEditor = Me.GetDefaultEditorWithCombo()
        ElseIf Me.HasMask AndAlso Not Me.IsCellMultiLine Then
            defaultEditor = Me.Layout.EditorWithMask
        ElseIf GetType(String) Is colDataType Then
            defaultEditor = Me.Layout.EditorWithText
        ElseIf GetType(Boolean) Is colDataType Then
            defaultEditor = Me.Layout.CheckEditor
        ElseIf GetType(DateTime) Is colDataType Then
            defaultEditor = Me.Layout.DateTimeEditor
        ElseIf GetType(Color) Is colDataType Then
            defaultEditor = Me.Layout.ColorPickerEditor
        ElseIf GetType(Image) Is colDataType OrElse colDataType.IsSubclassOf(GetType(Image)) Then
            Return Me.Layout.ImageRenderer
        Else
            Debug.Assert(False, "Don't have an editor for type " & colDataType.FullName)
            ' Types with no matching editor assert in debug builds and fall back to the text
            ' editor.
            defaultEditor = Me.Layout.EditorWithText
        End If
        Return defaultEditor
    End Function

    ''' <summary>
    ''' Clears the cached editor and sets the dirty flag so the next Editor read resolves again.
    ''' When the column has a layout, it also bumps the layout's cell child elements cache version
    ''' and dirties the grid element.
    ''' </summary>
    Friend Sub DirtyDefaultEditor()
        Me.defaultEditorDirtyFlag = True
        Me.verifyEditorVersionNumber += 1
        Me.lastEmbeddableEditor = Nothing

        If Not (Me.Layout Is Nothing) Then
            Me.Layout.BumpCellChildElementsCacheVersion()
            Me.Layout.DirtyGridElement()
        End If
    End Sub

    ''' <summary>
    ''' With no band or layout, any candidate is accepted, including Nothing. With a layout, Nothing
    ''' is rejected. For Object-typed columns, the type to check comes from the editor's default
    ''' owner and falls back to Object if the owner returns Nothing. The candidate's CanRenderType
    ''' then decides.
    ''' </summary>
    Friend Function IsEditorAppropriate(ByVal candidate As EmbeddableEditorBase) As Boolean
        If Nothing Is Me.Band OrElse Nothing Is Me.Band.Layout Then Return True

        If Not candidate Is Nothing Then
            Dim colDataType As Type = Me.DataType

            If GetType(Object) Is colDataType AndAlso Not (candidate.DefaultOwner Is Nothing) Then
                colDataType = candidate.DefaultOwner.GetDataType(Nothing)
                If colDataType Is Nothing Then colDataType = Me.DataType
            End If

            If candidate.CanRenderType(colDataType) Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The grids editor (optional)
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
    Public Property Editor() As EmbeddableEditorBase
        Get
            ' An editor set directly always wins, and it is not cached in lastEmbeddableEditor.
            If Not Me.embeddableEditor Is Nothing Then
                Return Me.embeddableEditor
            End If

            ' Resolved again only when nothing is cached or something has marked it dirty. The
            ' editor control's editor is used if it suits the data type; otherwise the default
            ' editor for no particular row is used.
            If Nothing Is Me.lastEmbeddableEditor OrElse Me.defaultEditorDirtyFlag Then

                ' See if this column has an editor control set that provides an embeddable editor.
                Dim provider As IProvidesEmbeddableEditor = TryCast(Me.EditorControl, IProvidesEmbeddableEditor)
                If Not provider Is Nothing AndAlso Me.IsEditorAppropriate(provider.Editor) Then
                    Me.lastEmbeddableEditor = provider.Editor
                Else
                    ' if not then just get the default editor now
                    Me.lastEmbeddableEditor = Me.GetDefaultEditor(Nothing)
                End If

                Me.defaultEditorDirtyFlag = False
            End If

            Return Me.lastEmbeddableEditor
        End Get

        Set(ByVal value As EmbeddableEditorBase)
            ' Setting the same instance again does nothing, so no edit-mode exit or invalidation
            ' happens.
            If Me.embeddableEditor Is value Then
                Return
            End If

            If Not value Is Nothing AndAlso Not Me.IsEditorAppropriate(value) Then
                Throw New ArgumentException(SR.GetString("LER_Exception_336", value.GetType().Name), SR.GetString("LER_Exception_337"))
            End If

            ' If grid is in edit mode then exit edit mode (with force) if the editor
            ' is changing.
            '
            Dim oldEditor As EmbeddableEditorBase = Me.Editor
            Dim exitEditMode As Boolean = True

            ' Edit mode is left alone when the new value is already the editor in effect, or when
            ' clearing the setting while the default editor is in use. For example, if an editor
            ' control already supplies editor X, setting Editor to X keeps the active cell
            ' editing.
            If Not value Is Nothing AndAlso oldEditor Is value Then
                exitEditMode = False
            ElseIf value Is Nothing AndAlso oldEditor Is Me.GetDefaultEditor(Nothing) Then
                exitEditMode = False
            End If

            ' The grid may not be an UltraGrid, in which case TryCast gives Nothing and no
            ' edit-mode exit is attempted.
            Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
            If exitEditMode AndAlso Not grid Is Nothing Then
                Dim activeCell As UltraGridCell = grid.ActiveCell
                ' Only an active cell of this column that is in edit mode is forced out.
                If Not activeCell Is Nothing AndAlso activeCell.IsInEditMode AndAlso activeCell.Column Is Me Then
                    activeCell.ExitEditMode(False, True)
                End If
            End If

            Me.embeddableEditor = value

            Me.DirtyDefaultEditor()
        End Set
    End Property

    Friend Sub ResetEditor()
        ' Clearing the explicit editor lets the getter fall back to the editor control or the
        ' default editor.
        Me.Editor = Nothing
    End Sub

#End Region ' Editor

#Region "EditorControl"

    ''' <summary>
    ''' In the getter, a control known only by name is resolved lazily. In the designer nothing is
    ''' resolved and the name is kept. Otherwise the form is searched, the control is adopted only
    ''' if it provides a suitable editor, and the name is cleared either way, so the search runs
    ''' once. In the setter, a non-provider control throws. Editor suitability is checked only when
    ''' a grid exists and is not initializing; Nothing is accepted.
    ''' </summary>
    <TypeConverter(GetType(ColumnEditorControlReferenceConverter)), LocalizedDescription("LD_UltraGridColumnTypeConverter_P_EditorControl")> _
    Public Property EditorControl() As Control
        Get
            If Me._editorControl Is Nothing AndAlso Not Me.editorControlName Is Nothing Then
                If Me.IsInDesigner Then Return Nothing

                Dim t As Control = FindEditorControlOnForm(Me.editorControlName, Nothing)

                If TypeOf t Is IProvidesEmbeddableEditor AndAlso Me.IsEditorAppropriate(DirectCast(t, IProvidesEmbeddableEditor).Editor) Then
                    Me.InternalSetEditorControl(t)
                End If

                Me.editorControlName = Nothing
            End If

            Return Me._editorControl
        End Get
        Set(ByVal value As Control)
            If Me._editorControl Is value Then
                Return
            End If

            If Not (value Is Nothing) AndAlso Not TypeOf value Is IProvidesEmbeddableEditor Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_316"), SR.GetString("LE_ArgumentException_317"))
            End If

            If Not Me.Layout Is Nothing Then
                If Not Me.Layout.Grid Is Nothing AndAlso Not Me.Layout.Grid.Initializing Then
                    Dim provider As IProvidesEmbeddableEditor = _
                        TryCast(value, IProvidesEmbeddableEditor)

                    If Not provider Is Nothing Then
                        Dim providedEditor As EmbeddableEditorBase = provider.Editor

                        If Not Me.IsEditorAppropriate(providedEditor) Then
                            Throw New ArgumentException(SR.GetString("LER_Exception_338", DirectCast(provider, Object).GetType.Name), SR.GetString("LER_ArguementException_317"))
                        End If
                    End If
                End If
            End If

            Me.InternalSetEditorControl(value)
        End Set
    End Property

    ''' <summary>
    ''' The Disposed handler moves from the old control to the new one, so disposing the current
    ''' control resets this property. The editor cache is then dirtied because the Editor getter
    ''' depends on the editor control.
    ''' </summary>
    Private Sub InternalSetEditorControl(ByVal control As Control)
        ' make sure after the control is disposed we set the property to null.
        '
        If Not Me._editorControl Is Nothing Then
            RemoveHandler Me._editorControl.Disposed, AddressOf Me.OnEditorControlDisposed
        End If

        Me._editorControl = control

        If Not Me._editorControl Is Nothing Then
            AddHandler Me._editorControl.Disposed, AddressOf Me.OnEditorControlDisposed
        End If

        Me.DirtyDefaultEditor()

    End Sub

    Private Sub OnEditorControlDisposed(ByVal sender As Object, ByVal e As EventArgs)
        ' Clears the reference through InternalSetEditorControl, which also unhooks this handler.
        Me.ResetEditorControl()
    End Sub

    ' Helper function to find the editor with the specified name.
    '
    Private Function FindEditorControlOnForm(ByVal name As String, ByVal controls As Control.ControlCollection) As Control
        ' With no collection given, the search starts at the form of the band's grid. Each control
        ' is tested, matching when it provides an embeddable editor and its Name equals the name
        ' exactly; otherwise its children are searched depth-first before the next sibling. Any
        ' exception ends the search with Nothing.
        Dim ParentForm As [Form]
        Try

            'If the controls collection is null, check to see if we have a reference
            'to a grid that we can navigate from to find the form from.
            '
            If controls Is Nothing Then
                If (Not Me._band Is Nothing) AndAlso (Not Me._band.Layout Is Nothing) AndAlso (Not Me._band.Layout.Grid Is Nothing) Then
                    ParentForm = Me._band.Layout.Grid.FindForm()
                    If ParentForm IsNot Nothing Then
                        controls = ParentForm.Controls
                    End If
                End If
            End If

            'Find the control.
            '
            If controls IsNot Nothing Then
                'Loop thru all controls to find matching editor at the highest level.
                '
                For Each ctrl As Control In controls
                    If TypeOf ctrl Is IProvidesEmbeddableEditor AndAlso ctrl.Name.Equals(name) Then
                        Return ctrl
                    Else
                        'If we fall into this block, then there is no control at the
                        'current level that matches, so check deeper in the tree
                        'by recursing the method.
                        '
                        Dim c As Control = Me.FindEditorControlOnForm(name, ctrl.Controls)
                        If c IsNot Nothing Then
                            Return c
                        End If
                    End If
                Next
            End If
        Catch
            ' just exit if there were any errors
            Return Nothing
        End Try

        Return Nothing
    End Function

    Protected Function ShouldSerializeEditorControl() As Boolean
        ' Checks only the field, so a control name that has not been resolved yet does not count
        ' as set.
        Return Not (Nothing Is Me._editorControl)
    End Function

    Protected Sub ResetEditorControl()
        Me.InternalSetEditorControl(Nothing)
    End Sub

#End Region ' EditorControl

#Region "IValueListsCollectionProvider Implementations"

    ' IValueListsCollectionProvider Implementations
    '
    Private ReadOnly Property ControlIValueListsCollectionProvider() As Control Implements IValueListsCollectionProvider.Control
        Get
            ' Returns Nothing when the column has no band or layout; otherwise returns the
            ' layout's grid.
            If Nothing Is Me.Band OrElse Nothing Is Me.Band.Layout Then Return Nothing

            Return Me.Band.Layout.Grid
        End Get
    End Property

    Private ReadOnly Property ValueListsIValueListsCollectionProvider() As ValueListsCollection Implements IValueListsCollectionProvider.ValueLists
        Get
            ' Also returns Nothing when the layout reports that it has no value lists, instead of
            ' returning its collection.
            If Nothing Is Me.Band OrElse Nothing Is Me.Band.Layout OrElse Not Me.Band.Layout.HasValueLists Then Return Nothing

            Return Me.Band.Layout.ValueLists
        End Get
    End Property

#End Region ' IValueListsCollectionProvider Implementations

#Region "CellChildElementsCacheVersion"

    Friend ReadOnly Property CellChildElementsCacheVersion() As Integer
        Get
            ' Sums the column's counter and the layout's counter, so bumping either one changes
            ' the result. For example, column 3 and layout 10 give 13, and one layout bump gives
            ' 14. It reads through _band.Layout, so the column needs a band with a layout.
            Return Me._cellChildElementsCacheVersion + Me._band.Layout.CellChildElementsCacheVersion
        End Get
    End Property

    Friend Sub BumpCellChildElementsCacheVersion()
        Me._cellChildElementsCacheVersion += 1
    End Sub

#End Region ' CellChildElementsCacheVersion

#Region "AutoSizeMode"

    Public Property AutoSizeMode() As ColumnAutoSizeMode
        Get
            Return Me._autoSizeMode
        End Get
        Set(ByVal value As ColumnAutoSizeMode)
            ' Only a value that actually changes is validated. An undefined enum value throws
            ' InvalidEnumArgumentException before anything is stored.
            If Me._autoSizeMode <> value Then
                If Not [Enum].IsDefined(GetType(ColumnAutoSizeMode), value) Then
                    Throw New InvalidEnumArgumentException("AutoSizeMode", CInt(value), GetType(ColumnAutoSizeMode))
                End If

                Me._autoSizeMode = value
                MyBase.NotifyPropChange(PropertyIds.ColumnAutoSizeMode)
            End If
        End Set
    End Property

    Public Sub ResetAutoSizeMode()
        Me.AutoSizeMode = ColumnAutoSizeMode.Default
    End Sub

    Protected Function ShouldSerializeAutoSizeMode() As Boolean
        Return Not (ColumnAutoSizeMode.Default = Me.AutoSizeMode)
    End Function

    Friend ReadOnly Property AutoSizeModeResolved() As ColumnAutoSizeMode
        Get
            ' A header that cannot be sized disables auto-sizing. Otherwise a non-Default column
            ' setting wins over the band's resolved mode.
            If Not Me.Header.AllowSizing Then
                Return ColumnAutoSizeMode.None
            End If

            If Me.ShouldSerializeAutoSizeMode() Then
                Return Me.AutoSizeMode
            End If

            Return Me.Band.ColumnAutoSizeModeResolved
        End Get
    End Property

#End Region ' AutoSizeMode

#Region "RowLayoutColumnInfo"

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property RowLayoutColumnInfo() As RowLayoutColumnInfo
        Get
            ' Created on first read, and its sub-object property changes are forwarded through the
            ' base class handler.
            If Me._rowLayoutColumnInfo Is Nothing Then
                Me._rowLayoutColumnInfo = New RowLayoutColumnInfo(Me)
                AddHandler Me._rowLayoutColumnInfo.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._rowLayoutColumnInfo
        End Get
    End Property

    Friend ReadOnly Property HasRowLayoutColumnInfo() As Boolean
        Get
            ' Checks only the field, so unlike RowLayoutColumnInfo it never creates the info.
            Return Not (Nothing Is Me._rowLayoutColumnInfo)
        End Get
    End Property

    Protected Function ShouldSerializeRowLayoutColumnInfo() As Boolean
        ' Uses the field so checking serialization does not create the info object.
        Return Not Me._rowLayoutColumnInfo Is Nothing AndAlso Me._rowLayoutColumnInfo.ShouldSerialize()
    End Function

    Public Sub ResetRowLayoutColumnInfo()
        ' Resets the existing values instead of discarding the object.
        If Not Me._rowLayoutColumnInfo Is Nothing Then
            Me._rowLayoutColumnInfo.Reset()
        End If
    End Sub

#End Region ' RowLayoutColumnInfo

#Region "Layout Item Implementation"

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
    Public ReadOnly Property IsVisibleInLayout() As Boolean
        Get
            Return Not Me.Hidden
        End Get
    End Property

    Friend ReadOnly Property MinimumSize() As Size
        Get
            ' Reading RowLayoutColumnInfo creates it if needed. Non-positive sizes mean "not set":
            ' width falls back to MinWidthActual and height to CardCellHeight. For example,
            ' MinimumCellSize (0, 20) gives (MinWidthActual, 20).
            Dim minSize As Size = Me.RowLayoutColumnInfo.MinimumCellSize

            If minSize.Width <= 0 Then
                minSize.Width = Me.MinWidthActual
            End If

            If minSize.Height <= 0 Then
                minSize.Height = Me.CardCellHeight

                ' In card view with headers in their own layout area, the cell is at least as tall
                ' as the card label.
                If Me.Band.CardView AndAlso Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                    minSize.Height = Math.Max(minSize.Height, Me.CardLabelSize.Height)
                End If
            End If

            Return minSize
        End Get
    End Property

    Friend ReadOnly Property MaximumSize() As Size
        Get
            ' Only the width is limited; height is always 0.
            Return New Size(Me.MaxWidth, 0)
        End Get
    End Property

    Friend ReadOnly Property PreferredSize() As Size
        Get
            ' Unset sizes fall back to the column Width and CardCellHeight, and the result is then
            ' raised to at least MinimumCellSize. For example, a preferred size of (0, 0) with
            ' Width 80, CardCellHeight 18 and MinimumCellSize (100, 0) gives (100, 18).
            Dim prefSize As Size = Me.RowLayoutColumnInfo.PreferredCellSize

            If prefSize.Width <= 0 Then
                prefSize.Width = Me.Width
            End If

            If prefSize.Height <= 0 Then
                prefSize.Height = Me.CardCellHeight

                If Me.Band.CardView AndAlso Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                    prefSize.Height = Math.Max(prefSize.Height, Me.CardLabelSize.Height)
                End If
            End If

            Dim minSize As Size = Me.RowLayoutColumnInfo.MinimumCellSize
            prefSize.Width = Math.Max(prefSize.Width, minSize.Width)
            prefSize.Height = Math.Max(prefSize.Height, minSize.Height)

            Return prefSize
        End Get
    End Property

    Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements ILayoutItem.MinimumSize
        Get
            ' A label-only item takes its size from the header, adjusted for the label position,
            ' instead of from the cell.
            If LabelPosition.LabelOnly = Me.RowLayoutColumnInfo.LabelPositionResolved Then
                Return LayoutUtility.AccountForLabelPosition(Me.Band, DirectCast(Me.Header, ILayoutItem).MinimumSize)
            End If

            Return Me.MinimumSize
        End Get
    End Property

    Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements ILayoutItem.PreferredSize
        Get
            If LabelPosition.LabelOnly = Me.RowLayoutColumnInfo.LabelPositionResolved Then
                Return LayoutUtility.AccountForLabelPosition(Me.Band, DirectCast(Me.Header, ILayoutItem).PreferredSize)
            End If

            Return Me.PreferredSize
        End Get
    End Property

    Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements ILayoutItem.IsVisible
        Get
            If Not Me.IsVisibleInLayout Then
                Return False
            End If

            Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

            ' When the label shares the cell's layout area, the label span is taken out of the
            ' column's span. If nothing is left, the cell item is hidden; for example, SpanX 2
            ' with a left label span of 2 leaves 0 and gives False.
            If Not Me.Band.AreColumnHeadersInSeparateLayoutArea AndAlso info.LabelSpanResolved > 0 Then
                Dim labelPos As LabelPosition = info.LabelPositionResolved

                If LabelPosition.Left = labelPos OrElse LabelPosition.Right = labelPos Then
                    If info.SpanXResolved - info.LabelSpanResolved <= 0 Then
                        Return False
                    End If
                ElseIf LabelPosition.Top = labelPos OrElse LabelPosition.Bottom = labelPos Then
                    If info.SpanYResolved - info.LabelSpanResolved <= 0 Then
                        Return False
                    End If
                End If
            End If

            Return True
        End Get
    End Property

#End Region ' Layout Item Implementation

#Region "Grid Bag Constraint Implementation"

    Private ReadOnly Property IGridBagConstraint_Anchor() As AnchorType Implements IGridBagConstraint.Anchor
        Get
            ' Both values are fixed, so the cell is centered and fills its whole layout slot in
            ' both directions.
            Return AnchorType.Center
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_Fill() As FillType Implements IGridBagConstraint.Fill
        Get
            Return FillType.Both
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_Insets() As Insets Implements IGridBagConstraint.Insets
        Get
            Return Me.RowLayoutColumnInfo.CellInsets
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_OriginX() As Integer Implements IGridBagConstraint.OriginX
        Get
            Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

            ' A left label in the shared area pushes the cell's origin right by the label span;
            ' for example, OriginX 0 with label span 1 gives 1. A right label does not move the
            ' origin and only reduces SpanX.
            If Not Me.Band.AreColumnHeadersInSeparateLayoutArea AndAlso LabelPosition.Left = info.LabelPositionResolved Then
                Return info.OriginXResolved + info.LabelSpanResolved
            End If

            Return info.OriginXResolved
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_OriginY() As Integer Implements IGridBagConstraint.OriginY
        Get
            Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

            ' A top label shifts the origin down in the same way; a bottom label only reduces
            ' SpanY.
            If Not Me.Band.AreColumnHeadersInSeparateLayoutArea AndAlso LabelPosition.Top = info.LabelPositionResolved Then
                Return info.OriginYResolved + info.LabelSpanResolved
            End If

            Return info.OriginYResolved
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_SpanX() As Integer Implements IGridBagConstraint.SpanX
        Get
            Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

            ' Left and right labels take their span out of the width; for example, SpanX 3 with
            ' label span 1 leaves 2. This matches the visibility check above.
            If Not Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                If LabelPosition.Left = info.LabelPositionResolved OrElse LabelPosition.Right = info.LabelPositionResolved Then
                    Return info.SpanXResolved - info.LabelSpanResolved
                End If
            End If

            Return info.SpanXResolved
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_SpanY() As Integer Implements IGridBagConstraint.SpanY
        Get
            Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

            ' Top and bottom labels take their span out of the height in the same way.
            If Not Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                If LabelPosition.Top = info.LabelPositionResolved OrElse LabelPosition.Bottom = info.LabelPositionResolved Then
                    Return info.SpanYResolved - info.LabelSpanResolved
                End If
            End If

            Return info.SpanYResolved
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_WeightX() As Single Implements IGridBagConstraint.WeightX
        Get
            Return Me.RowLayoutColumnInfo.WeightX
        End Get
    End Property

    Private ReadOnly Property IGridBagConstraint_WeightY() As Single Implements IGridBagConstraint.WeightY
        Get
            Return Me.RowLayoutColumnInfo.WeightY
        End Get
    End Property

#End Region ' Grid Bag Constraint Implementation

#Region "CellSizeResolved"

    <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CellSizeResolved() As Size
        Get
            Dim columnBand As UltraGridBand = Me.Band

            ' A column with no band has an empty size.
            If columnBand Is Nothing Then
                Return Size.Empty
            End If

            ' In row layout mode the size is the cached cell rectangle from the last layout pass.
            If columnBand.UseRowLayoutResolved Then
                Return Me.RowLayoutColumnInfo.CachedItemRectCell.Size
            End If

            ' Spacing and padding are removed from both the top and the bottom. For example,
            ' RowHeightResolved 20, spacing 1 and padding 2 give 20 - 2 * 3 = 14.
            Dim cellHeight As Integer = columnBand.RowHeightResolved - 2 * (columnBand.CellSpacingResolved + columnBand.CellPaddingResolved)
            Dim cellWidth As Integer = Me.Width

            Return New Size(cellWidth, cellHeight)
        End Get
    End Property

#End Region ' CellSizeResolved

#Region "Row Resolved Helpers"

    Friend Function GetEditor(ByVal row As UltraGridRow) As EmbeddableEditorBase
        ' With no row, the column-level editor is returned; with a row, the row decides the editor
        ' for this column.
        If row Is Nothing Then
            Return Me.Editor
        End If

        Return row.GetEditorResolved(Me)
    End Function

    Friend Function GetValueList(ByVal row As UltraGridRow) As IValueList
        ' GetDefaultEditor calls this with a possibly Nothing row; without a row, the column's own
        ' ValueList is used.
        If row Is Nothing Then
            Return Me.ValueList
        End If

        Return row.GetValueListResolved(Me)
    End Function

#End Region ' Row Resolved Helpers

#Region "CellDisplayStyle"

    Public Property CellDisplayStyle() As CellDisplayStyle
        Get
            Return Me._cellDisplayStyle
        End Get
        Set(ByVal value As CellDisplayStyle)
            ' Same pattern as AutoSizeMode: only a changed value is validated and stored, and then
            ' a notification is raised.
            If Me._cellDisplayStyle <> value Then
                If Not [Enum].IsDefined(GetType(CellDisplayStyle), value) Then
                    Throw New InvalidEnumArgumentException("CellDisplayStyle", CInt(value), GetType(CellDisplayStyle))
                End If

                Me._cellDisplayStyle = value
                MyBase.NotifyPropChange(PropertyIds.CellDisplayStyle)
            End If
        End Set
    End Property

    Public Sub ResetCellDisplayStyle()
        Me.CellDisplayStyle = Global.Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default
    End Sub

    Protected Function ShouldSerializeCellDisplayStyle() As Boolean
        Return Not (Global.Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default = Me.CellDisplayStyle)
    End Function

    Friend Function GetCellDisplayStyleResolved(ByVal row As UltraGridRow) As CellDisplayStyle
        ' The row is dereferenced here, so unlike GetEditor and GetValueList this overload needs a
        ' row that is not Nothing.
        Return Me.GetCellDisplayStyleResolved(row.GetCellIfAllocated(Me))
    End Function

#End Region ' CellDisplayStyle

End Class
