' Writes a grid column's settings into a SerializationInfo for binary serialization through
' ISerializable.GetObjectData. The method walks the column's properties in a fixed sequence, and
' for most of them asks the matching ShouldSerialize method whether the value should be added
' under its string key. A few entries depend on binding state instead: IsBound is always written,
' Key is always written for bound columns, and UnboundRelativePosition is written only for unbound
' ones. Appearance settings are taken from their holder fields, and value lists and editor
' controls are stored as a name or numeric ID where the code allows. The helpers SerializeLevel
' and SerializeUseEditorMaskSettings write Level and UseEditorMaskSettings with the same
' check-then-write pattern.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win

Partial Public Class UltraGridColumn

#Region "Member Variables"

    ''' <summary>
    ''' Written by GetObjectData under "RowLayoutColumnInfo" straight from this field, and only when
    ''' ShouldSerializeRowLayoutColumnInfo returns True.
    ''' </summary>
    Private _rowLayoutColumnInfo As RowLayoutColumnInfo

    ' Formula support related change.
    '
    Private _formulaErrorValue As Object

    ' NA 2008 Vol 2 - Advanced DataErrorInfo Support
    ' Added new SupportDataErrorInfo property

    ' NA2009 Vol 2 - Filtering
    ' Added support for various filter properties

#End Region ' Member Variables

    ''' <summary>
    ''' Returns True whenever the band has no group-by sort columns, whatever the value is. Once the
    ''' band has group-by sort columns, it returns True only if HiddenWhenGroupBy is not Default.
    ''' For example, a band with no group-by columns and HiddenWhenGroupBy left at Default still
    ''' gets the entry written.
    ''' </summary>
    Private Function ShouldSerializeHiddenWhenGroupBy() As Boolean
        Return Not Me.Band.HasGroupBySortColumns OrElse (DefaultableBoolean.Default <> Me.HiddenWhenGroupBy)
    End Function

#Region "ISerializable implementation"

    ' Implemented ISerializable.GetObjectData
    '
    ''' <summary>
    ''' Serializes UltraGridColumn.
    ''' </summary>
    Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Each block pairs a ShouldSerialize check with a write under a fixed key. The keys are
        ' the entry names in the SerializationInfo, so renaming one stores the value under a
        ' different name.
        If Me.ShouldSerializeCellActivation() Then
            Utils.SerializeProperty(info, "CellActivation", Me.CellActivation)
        End If

        If Me.ShouldSerializeAutoEdit() Then
            Utils.SerializeProperty(info, "AutoEdit", Me.AutoEdit)
        End If

        If Me.ShouldSerializeAutoSizeEdit() Then
            Utils.SerializeProperty(info, "AutoSizeEdit", Me.AutoSizeEdit)
        End If

        If Me.ShouldSerializeButtonDisplayStyle() Then
            Utils.SerializeProperty(info, "ButtonDisplayStyle", Me.ButtonDisplayStyle)
        End If

        If Me.ShouldSerializeCharacterCasing() Then
            Utils.SerializeProperty(info, "CharacterCasing", Me.CharacterCasing)
        End If

        If Me.ShouldSerializeCellAppearance() Then
            ' Stores the cellAppearanceHolder field, not the CellAppearance property. The other
            ' appearance entries below follow this holder pattern too.
            Utils.SerializeProperty(info, "CellAppearanceHolder", Me.cellAppearanceHolder)
        End If

        If Me.ShouldSerializeCellMultiLine() Then
            Utils.SerializeProperty(info, "CellMultiLine", Me.CellMultiLine)
        End If

        If Me.ShouldSerializeColSpan() Then
            Utils.SerializeProperty(info, "ColSpan", Me.ColSpan)
        End If

        If Me.ShouldSerializeDataType() Then
            ' The type is stored as its FullName string rather than as a Type object.
            Utils.SerializeProperty(info, "DataType", Me.DataType.FullName)
        End If

        If Me.ShouldSerializeMaxLength() Then
            Utils.SerializeProperty(info, "MaxLength", Me.MaxLength)
        End If

        If Me.ShouldSerializeHeader() Then
            Utils.SerializeProperty(info, "Header", Me.Header)
        End If

        If Me.ShouldSerializeHidden() Then
            ' Reads the backing field _hidden rather than going through the Hidden property.
            Utils.SerializeProperty(info, "Hidden", Me._hidden)
        End If

        If Me.ShouldSerializeHiddenWhenGroupBy() Then
            Utils.SerializeProperty(info, "HiddenWhenGroupBy", Me.HiddenWhenGroupBy)
        End If

        ' Bound columns always write their Key, even when ShouldSerializeKey returns False.
        ' Unbound columns write it only when ShouldSerializeKey allows it.
        If Me.IsBound OrElse Me.ShouldSerializeKey() Then
            Utils.SerializeProperty(info, "Key", Me.Key)
        End If

        ' Level is handled by a helper but keeps its place in the sequence, between Key and
        ' LockedWidth.
        Me.SerializeLevel(info)

        If Me.ShouldSerializeLockedWidth() Then
            Utils.SerializeProperty(info, "LockedWidth", Me.LockedWidth)
        End If

        If Me.ShouldSerializeMaskClipMode() Then
            Utils.SerializeProperty(info, "MaskClipMode", Me.MaskClipMode)
        End If

        If Me.ShouldSerializeMaskDataMode() Then
            Utils.SerializeProperty(info, "MaskDataMode", Me.MaskDataMode)
        End If

        If Me.ShouldSerializeMaskDisplayMode() Then
            Utils.SerializeProperty(info, "MaskDisplayMode", Me.MaskDisplayMode)
        End If

        If Me.ShouldSerializeMaskInput() Then
            Utils.SerializeProperty(info, "MaskInput", Me.MaskInput)
        End If

        If Me.ShouldSerializeMinWidth() Then
            Utils.SerializeProperty(info, "MinWidth", Me.MinWidth)
        End If

        If Me.ShouldSerializeMaxWidth() Then
            Utils.SerializeProperty(info, "MaxWidth", Me.MaxWidth)
        End If

        If Me.ShouldSerializeNullable() Then
            Utils.SerializeProperty(info, "Nullable", Me.Nullable)
        End If

        If Me.ShouldSerializePromptChar() Then
            Utils.SerializeProperty(info, "PromptChar", Me.PromptChar)
        End If

        If Me.ShouldSerializePadChar() Then
            Utils.SerializeProperty(info, "PadChar", Me.PadChar)
        End If

        If Me.ShouldSerializeProportionalResize() Then
            Utils.SerializeProperty(info, "ProportionalResize", Me.ProportionalResize)
        End If

        If Me.ShouldSerializeStyle() Then
            Utils.SerializeProperty(info, "Style", Me.Style)
        End If

        If Me.ShouldSerializeTabStop() Then
            Utils.SerializeProperty(info, "TabStop", Me.TabStop)
        End If

        If Me.ShouldSerializeAllowRowFiltering() Then
            Utils.SerializeProperty(info, "AllowRowFiltering", Me.AllowRowFiltering)
        End If

        If Me.ShouldSerializeAllowRowSummaries() Then
            Utils.SerializeProperty(info, "AllowRowSummaries", Me.AllowRowSummaries)
        End If

        If Me.ShouldSerializeAutoSizeMode() Then
            Utils.SerializeProperty(info, "AutoSizeMode", Me.AutoSizeMode)
        End If

        If Me.ShouldSerializeNullText() Then
            Utils.SerializeProperty(info, "NullText", Me.NullText)
        End If

        If Me.ShouldSerializeCellDisplayStyle() Then
            Utils.SerializeProperty(info, "CellDisplayStyle", Me.CellDisplayStyle)
        End If

        If Me.ShouldSerializeValueList() Then
            ' An UltraDropDown is stored by its control Name under "ValueListControl". A ValueList
            ' is stored by InternalID under "ValueListId" when it is registered in the layout, and
            ' otherwise inline as the object under "ValueList". Any other ValueList type writes
            ' nothing.
            If TypeOf Me.ValueList Is UltraDropDown Then
                Dim dd As UltraDropDown = CType(Me.ValueList, UltraDropDown)
                Utils.SerializeProperty(info, "ValueListControl", dd.Name)
            ElseIf TypeOf Me.ValueList Is ValueList Then
                Dim vl As ValueList = CType(Me.ValueList, ValueList)
                ' The ID is used only if InternalID is positive and the band's layout ValueLists
                ' contains this list. The AndAlso chain checks Band and Band.Layout for Nothing
                ' before calling Contains. For example, a list with InternalID 0 is written
                ' inline.
                If 0 < vl.InternalID AndAlso Band IsNot Nothing AndAlso Band.Layout IsNot Nothing AndAlso Band.Layout.ValueLists.Contains(vl) Then
                    Utils.SerializeProperty(info, "ValueListId", vl.InternalID)
                Else
                    Utils.SerializeProperty(info, "ValueList", vl)
                End If
            ElseIf Me.ValueList Is Nothing Then
                ' With no ValueList object set, the column falls back to its stored valueListId
                ' and valueListControlName fields. A non-zero ID takes precedence over the control
                ' name, and nothing is written if both are empty.
                If 0 <> valueListId Then
                    Utils.SerializeProperty(info, "ValueListId", valueListId)
                ElseIf valueListControlName IsNot Nothing Then
                    Utils.SerializeProperty(info, "ValueListControl", valueListControlName)
                End If
            End If
        End If

        If Me.ShouldSerializeVertScrollBar() Then
            Utils.SerializeProperty(info, "VertScrollBar", Me.VertScrollBar)
        End If

        If Me.ShouldSerializeWidth() Then
            Utils.SerializeProperty(info, "Width", Me.Width)
        End If

        If Me.ShouldSerializeSortIndicator() Then
            ' Unlike the other entries, this goes directly through info.AddValue, with the
            ' _sortIndicator enum converted to an Integer by CInt.
            info.AddValue("SortIndicator", CInt(Me._sortIndicator))
        End If

        If Me.ShouldSerializeFormat() Then
            Utils.SerializeProperty(info, "Format", Me._format)
        End If

        If Me.ShouldSerializeAllowGroupBy() Then
            Utils.SerializeProperty(info, "AllowGroupBy", Me._allowGroupBy)
        End If

        If Not Me.IsBound Then
            ' Only unbound columns carry a relative position.
            Utils.SerializeProperty(info, "UnboundRelativePosition", Me.UnboundRelativePosition)
        End If

        ' Always serialize IsBound property for later optimization. Otherwise when we 
        ' deserialize the data and comparing the columns collections, the bound and
        ' unbound column headers will get mismatched.
        '
        Utils.SerializeProperty(info, "IsBound", Me.IsBound)

        If Me.ShouldSerializeMaskLiteralsAppearance() Then
            ' The key is written exactly as spelled here, so any code that looks it up has to use
            ' the same spelling.
            Utils.SerializeProperty(info, "MaskListeralsAppearanceHolder", Me.maskLiteralsAppearanceHolder)
        End If

        If Me.ShouldSerializeCellButtonAppearance() Then
            Utils.SerializeProperty(info, "CellButtonAppearanceHolder", Me.cellButtonAppearanceHolder)
        End If

        If Me.ShouldSerializeMinValue() Then
            ' MinValue and MaxValue are Object-typed, so they use SerializeObjectProperty instead
            ' of SerializeProperty.
            Utils.SerializeObjectProperty(info, "MinValue", Me.MinValue)
        End If

        If Me.ShouldSerializeMaxValue() Then
            Utils.SerializeObjectProperty(info, "MaxValue", Me.MaxValue)
        End If

        ' All serialization should happen for the design instance. We check for this later in the method and allow it to fall through to the rest of the
        ' serialization code, since we now modify properties to represent what the property panel should see as the 'correct' setting,
        ' instead of what is actually 'persistence' in the layout (see RowResizeSetting property in layout for example)
        If Me.ShouldSerializeEditorControl() OrElse Me.IsInDesigner Then
            ' This block runs when ShouldSerializeEditorControl is True or the column is in the
            ' designer. A live EditorControl's Name wins over the stored editorControlName field,
            ' and nothing is written if both are Nothing.
            Dim editor As Control = Me.EditorControl

            If editor IsNot Nothing Then
                Utils.SerializeProperty(info, "EditorControlName", editor.Name)
            ElseIf editorControlName IsNot Nothing Then
                Utils.SerializeProperty(info, "EditorControlName", editorControlName)
            End If
        End If

        ' UseEditorMaskSettings is written by a helper, which reads the _useEditorMaskSettings
        ' field.
        Me.SerializeUseEditorMaskSettings(info)

        If Me.ShouldSerializeRowLayoutColumnInfo() Then
            Utils.SerializeProperty(info, "RowLayoutColumnInfo", Me._rowLayoutColumnInfo)
        End If

        ' Added DefaultCellValue property.
        '
        If Me.ShouldSerializeDefaultCellValue() Then
            ' The DefaultCellValue entry is stored from the defaultAddRowCellValue field.
            Utils.SerializeObjectProperty(info, "DefaultCellValue", Me.defaultAddRowCellValue)
        End If

        ' NAS9.2 ShowInkButton property
        If Me.ShouldSerializeShowInkButton() Then
            ' ShowInkButton and ShowCalculatingText are written through the object-typed
            ' serializer.
            Utils.SerializeObjectProperty(info, "ShowInkButton", Me.ShowInkButton)
        End If

        If Me.ShouldSerializeShowCalculatingText() Then
            Utils.SerializeObjectProperty(info, "ShowCalculatingText", Me.ShowCalculatingText)
        End If

        If Me.ShouldSerializeFormulaErrorAppearance() Then
            Utils.SerializeProperty(info, "FormulaErrorAppearance", Me.formulaErrorAppearanceHolder)
        End If

        ' NAS 5.2 Formula Support
        '
        If Me.ShouldSerializeFormula() Then
            ' The formula text is written through the Formula property. Its error appearance and
            ' error value are written as separate entries just before and after this one.
            Utils.SerializeProperty(info, "Formula", Me.Formula)
        End If

        ' Formula support related change.
        '
        If Me.ShouldSerializeFormulaErrorValue() Then
            Utils.SerializeObjectProperty(info, "FormulaErrorValue", Me._formulaErrorValue)
        End If

        If Me.ShouldSerializeMergedCellContentArea() Then
            Utils.SerializeProperty(info, "MergedCellContentArea", Me.MergedCellContentArea)
        End If

        If Me.ShouldSerializeMergedCellStyle() Then
            Utils.SerializeProperty(info, "MergedCellStyle", Me.MergedCellStyle)
        End If

        If Me.ShouldSerializeMergedCellEvaluationType() Then
            Utils.SerializeProperty(info, "MergedCellEvaluationType", Me.MergedCellEvaluationType)
        End If

        If Me.ShouldSerializeMergedCellAppearance() Then
            Utils.SerializeProperty(info, "MergedCellAppearance", Me.mergedCellAppearanceHolder)
        End If

        ' NA 2008 Vol 2 - Advanced DataErrorInfo Support
        ' Added logic to serialize the new SupportDataErrorInfo property.
        '
        If Me.ShouldSerializeSupportDataErrorInfo() Then
            ' Stored from the _supportDataErrorInfo backing field.
            Utils.SerializeProperty(info, "SupportDataErrorInfo", Me._supportDataErrorInfo)
        End If

        ' Filtering
        ' Added logic to serialize the various new filter properties.
        '
        If Me.ShouldSerializeFilterEvaluationTrigger() Then
            Utils.SerializeProperty(info, "FilterEvaluationTrigger", Me.FilterEvaluationTrigger)
        End If

        If Me.ShouldSerializeFilterOperandStyle() Then
            Utils.SerializeProperty(info, "FilterOperandStyle", Me.FilterOperandStyle)
        End If

        If Me.ShouldSerializeFilterOperatorDefaultValue() Then
            Utils.SerializeProperty(info, "FilterOperatorDefaultValue", Me.FilterOperatorDefaultValue)
        End If

        If Me.ShouldSerializeFilterOperatorDropDownItems() Then
            Utils.SerializeProperty(info, "FilterOperatorDropDownItems", Me.FilterOperatorDropDownItems)
        End If

        If Me.ShouldSerializeFilterOperatorLocation() Then
            Utils.SerializeProperty(info, "FilterOperatorLocation", Me.FilterOperatorLocation)
        End If

        If Me.ShouldSerializeFilterCellAppearance() Then
            Utils.SerializeProperty(info, "FilterCellAppearance", Me.filterCellAppearanceHolder)
        End If

        If Me.ShouldSerializeFilterOperatorAppearance() Then
            Utils.SerializeProperty(info, "FilterOperatorAppearance", Me.filterOperatorAppearanceHolder)
        End If

        If Me.ShouldSerializeFilterComparisonType() Then
            ' FilterComparisonType and FilterClearButtonVisible are read from their backing
            ' fields, while the other filter settings go through their properties.
            Utils.SerializeProperty(info, "FilterComparisonType", Me._filterComparisonType)
        End If

        If Me.ShouldSerializeFilterClearButtonVisible() Then
            Utils.SerializeProperty(info, "FilterClearButtonVisible", Me._filterClearButtonVisible)
        End If

        If Me.ShouldSerializeMinLength() Then
            Utils.SerializeProperty(info, "MinLength", Me.MinLength)
        End If

        If Me.ShouldSerializeMaxValueExclusive() Then
            ' MaxValueExclusive and MinValueExclusive are object-typed, like MinValue and
            ' MaxValue.
            Utils.SerializeObjectProperty(info, "MaxValueExclusive", Me.MaxValueExclusive)
        End If

        If Me.ShouldSerializeMinValueExclusive() Then
            Utils.SerializeObjectProperty(info, "MinValueExclusive", Me.MinValueExclusive)
        End If

        If Me.ShouldSerializeRegexPattern() Then
            Utils.SerializeProperty(info, "RegexPattern", Me.RegexPattern)
        End If

        ' This entry has no ShouldSerialize method. It is written whenever any constraint flag is
        ' set, that is, whenever the value differs from XsdConstraintFlags.None.
        If Me.XsdSuppliedConstraints <> XsdConstraintFlags.None Then
            Utils.SerializeProperty(info, "XsdSuppliedConstraints", Me.XsdSuppliedConstraints)
        End If

        If Me.ShouldSerializeGroupByMode() Then
            ' GroupByMode and SortComparisonType are the last entries written, each guarded by its
            ' own ShouldSerialize check.
            Utils.SerializeProperty(info, "GroupByMode", Me.GroupByMode)
        End If

        If Me.ShouldSerializeSortComparisonType() Then
            Utils.SerializeProperty(info, "SortComparisonType", Me.SortComparisonType)
        End If
    End Sub

    ''' <summary>
    ''' Called once from GetObjectData. It writes the _level field under "Level" only when
    ''' ShouldSerializeLevel returns True.
    ''' </summary>
    Private Sub SerializeLevel(ByVal info As System.Runtime.Serialization.SerializationInfo)
        If Me.ShouldSerializeLevel() Then
            Utils.SerializeProperty(info, "Level", Me._level)
        End If
    End Sub

    ''' <summary>
    ''' Called from GetObjectData after the editor control entry. It writes _useEditorMaskSettings
    ''' under "UseEditorMaskSettings" only when ShouldSerializeUseEditorMaskSettings returns True.
    ''' </summary>
    Private Sub SerializeUseEditorMaskSettings(ByVal info As System.Runtime.Serialization.SerializationInfo)
        If Me.ShouldSerializeUseEditorMaskSettings() Then
            Utils.SerializeProperty(info, "UseEditorMaskSettings", Me._useEditorMaskSettings)
        End If
    End Sub

#End Region ' ISerializable implementation

End Class
