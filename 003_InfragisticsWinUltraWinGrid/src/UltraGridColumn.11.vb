' Provides the filter, value-constraint, grouping and sorting settings of a grid column, plus a
' type converter that emits constructor calls for designer code and a row visitor that measures
' text widths. Most of the *Resolved properties walk one chain: a value set on the column wins,
' then the band's override, then the layout's override, and last a built-in default. For the
' filter-row settings, that default is read from per-column fields that
' VerifyFilterRowRelatedCache rebuilds whenever verifyEditorVersionNumber has moved on. Constraint
' setters write into a ValueConstraint created on first use, clear their own
' XsdSuppliedConstraints bit and raise NotifyPropChange. TraverseRowsCallback is handed rows one
' at a time, keeps the widest measured text in its width field, and tells the traversal when to
' stop.
Imports System.Globalization
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine

Partial Public Class UltraGridColumn

#Region "Private Members"

    ''' <summary>
    ''' Created on the first read of FilterOperandEditorOwnerInfo and reused afterward, so every
    ''' caller gets the same owner-info instance for this column.
    ''' </summary>
    Private _filterOperandEditorOwnerInfo As FilterOperandEmbeddableEditorOwnerInfo
    ''' <summary>
    ''' Created on the first read of FilterOperatorEditorOwnerInfo and reused afterward, the same
    ''' way as the operand owner info above.
    ''' </summary>
    Private _filterOperatorEditorOwnerInfo As FilterOperatorEmbeddableEditorOwnerInfo

#End Region ' Private Members

#Region "Private properties"

    ''' <summary>
    ''' True only when the column is attached to a band whose layout has a grid, and that grid
    ''' reports DesignMode through IGridDesignInfo; any missing link along the way gives False.
    ''' </summary>
    Private ReadOnly Property IsInDesigner() As Boolean
        Get
            Dim gridDesignInfo As Infragistics.Win.UltraWinGrid.Design.IGridDesignInfo

            ' Each link is tested before it is dereferenced, so a detached column or a layout
            ' without a grid returns False instead of throwing.
            If Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing AndAlso Not Me._band.Layout.Grid Is Nothing Then

                gridDesignInfo = Me.Band.Layout.Grid

                If Not gridDesignInfo Is Nothing AndAlso gridDesignInfo.DesignMode Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property
#End Region

#Region "Properties"

#Region "FilterOperatorAppearance"

    ''' <summary>
    ''' Provides access to the filter operator appearance property.
    ''' </summary>
    <LocalizedDescription("LDR_UltraGridOverride_P_FilterOperatorAppearance")> _
    <LocalizedCategory("LC_Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property FilterOperatorAppearance() As AppearanceBase
        Get
            ' The holder is created lazily and subscribed to SubObjectPropChangeHandler, so edits
            ' made inside the appearance object reach the column's change notification.
            If Me.filterOperatorAppearanceHolder Is Nothing Then
                Me.filterOperatorAppearanceHolder = New AppearanceHolder
                AddHandler Me.filterOperatorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Collection is reassigned on every read so the holder always resolves against the
            ' appearances collection of the layout the column currently belongs to.
            If Not Me.Layout Is Nothing Then
                Me.filterOperatorAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.filterOperatorAppearanceHolder.Appearance
        End Get

        Set(ByVal Value As AppearanceBase)
            ' Assigning the appearance that is already held returns at once, which avoids a
            ' redundant NotifyPropChange.
            If Not Me.filterOperatorAppearanceHolder Is Nothing AndAlso _
              Me.filterOperatorAppearanceHolder.HasAppearance AndAlso Value Is Me.filterOperatorAppearanceHolder.Appearance Then Return

            ' Creating the holder here mirrors the getter, so setting the property before it was
            ' ever read still wires up the change handler.
            If Me.filterOperatorAppearanceHolder Is Nothing Then
                Me.filterOperatorAppearanceHolder = New AppearanceHolder
                AddHandler Me.filterOperatorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.Layout Is Nothing Then
                Me.filterOperatorAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Me.filterOperatorAppearanceHolder.Appearance = Value

            Me.NotifyPropChange(PropertyIds.FilterOperatorAppearance)
        End Set
    End Property
    ''' <summary>
    ''' Reads the holder without creating it, unlike the FilterOperatorAppearance getter, so asking
    ''' whether an appearance exists allocates nothing.
    ''' </summary>
    Friend ReadOnly Property HasFilterOperatorAppearance() As Boolean
        Get
            Return Not Me.filterOperatorAppearanceHolder Is Nothing AndAlso filterOperatorAppearanceHolder.HasAppearance
        End Get
    End Property

    ''' <summary>
    ''' Serialized only when an appearance is actually held and the holder itself reports that it
    ''' has something to write.
    ''' </summary>
    Protected Function ShouldSerializeFilterOperatorAppearance() As Boolean
        Return Me.HasFilterOperatorAppearance AndAlso Me.filterOperatorAppearanceHolder.ShouldSerialize()
    End Function

    ''' <summary>
    ''' When no holder has been created there is nothing to reset, so no holder is allocated just to
    ''' clear it.
    ''' </summary>
    Public Sub ResetFilterOperatorAppearance()
        If Not Me.filterOperatorAppearanceHolder Is Nothing Then
            Me.filterOperatorAppearanceHolder.Reset()
        End If
    End Sub

    ''' <summary>
    ''' flags marks the appearance properties still unresolved. The column's own appearance merges
    ''' first, then the band and layout override appearances through MergeBLOverrideAppearances, and
    ''' any bits left after that receive fixed fallbacks.
    ''' </summary>
    Friend Sub ResolveFilterOperatorAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
        If Me.HasFilterOperatorAppearance Then
            Me.FilterOperatorAppearance.MergeData(appData, flags)
        End If

        Me.Band.MergeBLOverrideAppearances(appData, flags, UltraGridOverride.OverrideAppearanceIndex.FilterOperatorAppearance)

        ' If no level supplied a border color, ControlDark is used. Because the bit is known to be
        ' set, Xor clears it. For example, flags = BorderColor Or ImageVAlign becomes ImageVAlign
        ' alone.
        If (flags And AppearancePropFlags.BorderColor) <> 0 Then
            appData.BorderColor = SystemColors.ControlDark
            flags = flags Xor AppearancePropFlags.BorderColor
        End If

        ' The same fallback applies to the vertical image alignment, which becomes Middle and has
        ' its bit cleared so later resolution steps treat it as done.
        If (flags And AppearancePropFlags.ImageVAlign) <> 0 Then
            appData.ImageVAlign = VAlign.Middle
            flags = flags Xor AppearancePropFlags.ImageVAlign
        End If
    End Sub
#End Region ' FilterOperatorAppearance

#Region "FilterEvaluationTrigger"

#Region "Private Class AppearanceCache"

    ''' <summary>
    ''' Sealed holder for a single AppearanceData value, exposed through a Friend field; it declares
    ''' nothing beyond that field and an empty constructor.
    ''' </summary>
    Private NotInheritable Class AppearanceCache

        Friend data As Infragistics.Win.AppearanceData

        Public Sub New()
        End Sub

    End Class

#End Region ' Private Class AppearanceCache

#Region "FilterEvaluationTriggerResolved"

    ''' <summary>
    ''' Takes the first explicitly set value from column, band override and layout override in that
    ''' order. Unlike the other filter settings, the final fallback is the fixed OnCellValueChange
    ''' and not a per-column cache.
    ''' </summary>
    Friend ReadOnly Property FilterEvaluationTriggerResolved() As FilterEvaluationTrigger
        Get
            If Me.ShouldSerializeFilterEvaluationTrigger() Then
                Return Me.FilterEvaluationTrigger
            End If

            If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterEvaluationTrigger() Then
                Return Me.Band.Override.FilterEvaluationTrigger
            End If

            If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterEvaluationTrigger() Then
                Return Me.Layout.Override.FilterEvaluationTrigger
            End If

            Return Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
        End Get
    End Property

#End Region ' FilterEvaluationTriggerResolved

#Region "Nested type: UltraGridColumnTypeConverter"
    ''' <summary>
    ''' TypeConverter class for the UltraGridColumn object
    ''' </summary>
    Partial Public NotInheritable Class UltraGridColumnTypeConverter
        Inherits ExpandableObjectConverter

        ''' <summary>
        ''' Advertises InstanceDescriptor as a target so designer serialization can write a
        ''' constructor call for the column; every other target type is left to
        ''' ExpandableObjectConverter.
        ''' </summary>
        Public Overrides Function CanConvertTo( _
            ByVal context As System.ComponentModel.ITypeDescriptorContext, _
            ByVal destinationType As System.Type) As Boolean

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Return True
            End If

            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        ''' <summary>
        ''' Builds an InstanceDescriptor whose constructor arguments capture the column's key,
        ''' unbound position, value list, group placement and sort state, picking the narrowest
        ''' constructor that still carries every piece of state the column has.
        ''' </summary>
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' A missing destination type is rejected before any type comparison is made.
            If destinationType Is Nothing Then
                Throw New ArgumentNullException( _
                    Infragistics.Shared.SR.GetString("LE_ArgumentNullException_20"))
            End If

            ' Only an UltraGridColumn converted to InstanceDescriptor is handled here; any other
            ' value or target, and any branch whose constructor lookup returns Nothing, drops
            ' through to the base conversion at the end.
            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso TypeOf value Is UltraGridColumn Then

                Dim constructor As ConstructorInfo = Nothing
                Dim column As UltraGridColumn
                Dim sortIndex, groupColumntIndex, pos As Integer
                Dim vlValue As Object = Nothing
                Dim vl As IValueList

                column = DirectCast(value, UltraGridColumn)

                ' Both indexes become -1 when the column has no band or group, and also when
                ' IndexOf does not find it, so -1 means "not sorted" or "not in a group".
                sortIndex = If(column.Band Is Nothing, -1, column.Band.SortedColumns.IndexOf(column))
                groupColumntIndex = If(column.Group Is Nothing, -1, column.Group.Columns.IndexOf(column))
                pos = column.UnboundRelativePosition

                ' Get vallist
                vl = column.ValueList
                ' The value list is recorded by InternalID for a ValueList, by Name for an
                ' UltraDropDown, otherwise by the stored control name, otherwise by a nonzero
                ' stored id; if none of these apply, vlValue stays Nothing.
                If TypeOf vl Is ValueList Then
                    vlValue = DirectCast(vl, ValueList).InternalID
                ElseIf TypeOf vl Is UltraDropDown Then
                    vlValue = DirectCast(vl, UltraDropDown).Name
                ElseIf column.valueListControlName IsNot Nothing AndAlso column.valueListControlName.Length > 0 Then
                    vlValue = column.valueListControlName
                ElseIf column.valueListId <> 0 Then
                    vlValue = column.valueListId
                End If

                ' The sort index and the group index pick the overload. For example, a column at
                ' group index 2 and sort index 0 uses the nine-argument constructor, and a grouped
                ' but unsorted column uses the six-argument one.
                If groupColumntIndex >= 0 AndAlso sortIndex >= 0 Then
                    constructor = GetType(UltraGridColumn).GetConstructor(New Type() _
                        {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(Integer), GetType(Integer), GetType(Integer), GetType(SortIndicator), GetType(Boolean)})
                    If Not constructor Is Nothing Then
                        ' Passing False as the isComplete argument tells the serializer that the
                        ' constructor does not carry every setting, so the remaining properties
                        ' are still written as assignments.
                        Return New InstanceDescriptor(constructor, _
                            New Object() {column.Key, pos, vlValue, column.Group.InternalID, groupColumntIndex, column.Level, sortIndex, column.SortIndicator, column._isGroupByColumn}, False)
                    End If
                ElseIf groupColumntIndex >= 0 Then
                    ' Grouped but unsorted: the group's InternalID, the position within the group
                    ' and Level are passed, and sort state is left out.
                    constructor = GetType(UltraGridColumn).GetConstructor(New Type() _
                        {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(Integer), GetType(Integer)})
                    If Not constructor Is Nothing Then
                        Return New InstanceDescriptor(constructor, _
                             New Object() {column.Key, pos, vlValue, column.Group.InternalID, groupColumntIndex, column.Level}, False)
                    End If
                ElseIf sortIndex >= 0 Then
                    ' Sorted but not in a group: sortIndex, SortIndicator and the group-by flag
                    ' are passed so sorting and grouping survive a reload.
                    constructor = GetType(UltraGridColumn).GetConstructor(New Type() _
                                {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(SortIndicator), GetType(Boolean)})
                    If Not constructor Is Nothing Then
                        Return New InstanceDescriptor(constructor, _
                            New Object() {column.Key, pos, vlValue, sortIndex, column.SortIndicator, column._isGroupByColumn}, False)
                    End If

                ElseIf vlValue IsNot Nothing Then
                    ' Reached only for a column that is neither grouped nor sorted but has a value
                    ' list, which needs key, position and the value-list reference.
                    constructor = GetType(UltraGridColumn).GetConstructor(New Type() _
                        {GetType(String), GetType(Integer), GetType(Object)})
                    If Not constructor Is Nothing Then
                        Return New InstanceDescriptor(constructor, _
                            New Object() {column.Key, pos, vlValue}, False)
                    End If

                ElseIf pos >= 0 Then
                    ' No value list, group or sort: the position is passed only when
                    ' UnboundRelativePosition is zero or greater.
                    constructor = GetType(UltraGridColumn).GetConstructor(New Type() _
                        {GetType(String), GetType(Integer)})
                    If Not constructor Is Nothing Then
                        Return New InstanceDescriptor(constructor, _
                            New Object() {column.Key, pos}, False)
                    End If

                Else
                    ' The fallback needs nothing but the key.
                    constructor = GetType(UltraGridColumn).GetConstructor(New Type() _
                        {GetType(String)})
                    If Not constructor Is Nothing Then
                        Return New InstanceDescriptor(constructor, _
                            New Object() {column.Key}, False)
                    End If

                End If
            End If

            ' default
            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End Function
    End Class
#End Region ' Nested type: UltraGridColumnTypeConverter

#End Region ' FilterEvaluationTrigger

#Region "FilterOperandStyle"

#Region "FilterOperandStyleResolved"

    ''' <summary>
    ''' When row filtering resolves to False, the operand is Disabled no matter what the column,
    ''' band or layout ask for; otherwise the usual column, band, layout chain applies.
    ''' </summary>
    Friend ReadOnly Property FilterOperandStyleResolved() As FilterOperandStyle
        Get
            If DefaultableBoolean.False = Me.AllowRowFilteringResolved Then
                Return Infragistics.Win.UltraWinGrid.FilterOperandStyle.Disabled
            End If

            If Me.ShouldSerializeFilterOperandStyle() Then
                Return Me.FilterOperandStyle
            End If

            If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperandStyle() Then
                Return Me.Band.Override.FilterOperandStyle
            End If

            If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperandStyle() Then
                Return Me.Layout.Override.FilterOperandStyle
            End If

            ' The cached default depends on the column's data type, so the cache is brought up to
            ' date before the field is read.
            Me.VerifyFilterRowRelatedCache()
            Return Me.cachedDefaultFilterOperandStyle
        End Get
    End Property

#End Region ' FilterOperandStyleResolved

#End Region ' FilterOperandStyle

#Region "FilterOperatorLocation"

    ''' <summary>
    ''' Same chain as the other filter settings. The built-in default is WithOperand, unless the
    ''' cache found one or no operators to choose from, in which case it is Hidden.
    ''' </summary>
    Friend ReadOnly Property FilterOperatorLocationResolved() As FilterOperatorLocation
        Get
            If Me.ShouldSerializeFilterOperatorLocation() Then
                Return Me.FilterOperatorLocation
            End If

            If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperatorLocation() Then
                Return Me.Band.Override.FilterOperatorLocation
            End If

            If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperatorLocation() Then
                Return Me.Layout.Override.FilterOperatorLocation
            End If

            Me.VerifyFilterRowRelatedCache()
            Return Me.cachedDefaultFilterOperatorLocation
        End Get
    End Property

#End Region ' FilterOperatorLocation

#Region "FilterOperandEditor"

    ''' <summary>
    ''' Both editor properties reach through _band.Layout, so they need the column to be attached to
    ''' a band that has a layout; the layout decides which editor serves this column.
    ''' </summary>
    Friend ReadOnly Property FilterOperatorEditor() As EmbeddableEditorBase
        Get
            Return Me._band.Layout.GetFilterOperatorEditor(Me)
        End Get
    End Property

    Friend ReadOnly Property FilterOperandEditor() As EmbeddableEditorBase
        Get
            Return Me._band.Layout.GetFilterOperandEditor(Me)
        End Get
    End Property

#End Region ' FilterOperandEditor

#Region "FilterOperandEditorOwnerInfo"

    ''' <summary>
    ''' Lazily creates and keeps one owner-info object bound to this column for the operand editor.
    ''' </summary>
    Friend ReadOnly Property FilterOperandEditorOwnerInfo() As FilterOperandEmbeddableEditorOwnerInfo
        Get
            If Me._filterOperandEditorOwnerInfo Is Nothing Then
                Me._filterOperandEditorOwnerInfo = New FilterOperandEmbeddableEditorOwnerInfo(Me)
            End If

            Return Me._filterOperandEditorOwnerInfo
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates and keeps one owner-info object bound to this column for the operator editor.
    ''' </summary>
    Friend ReadOnly Property FilterOperatorEditorOwnerInfo() As FilterOperatorEmbeddableEditorOwnerInfo
        Get
            If Me._filterOperatorEditorOwnerInfo Is Nothing Then
                Me._filterOperatorEditorOwnerInfo = New FilterOperatorEmbeddableEditorOwnerInfo(Me)
            End If

            Return Me._filterOperatorEditorOwnerInfo
        End Get
    End Property

#End Region ' FilterOperandEditorOwnerInfo

#Region "FilterOperatorDropDownItems"

    ''' <summary>
    ''' Resolves the set of operators offered in the filter row's operator drop-down, falling back
    ''' to the type-based cached default.
    ''' </summary>
    Friend ReadOnly Property FilterOperatorDropDownItemsResolved() As FilterOperatorDropDownItems
        Get
            If Me.ShouldSerializeFilterOperatorDropDownItems() Then
                Return Me.FilterOperatorDropDownItems
            End If

            If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperatorDropDownItems() Then
                Return Me.Band.Override.FilterOperatorDropDownItems
            End If

            If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperatorDropDownItems() Then
                Return Me.Layout.Override.FilterOperatorDropDownItems
            End If

            Me.VerifyFilterRowRelatedCache()
            Return Me.cachedDefaultFilterOperatorDropDownItems
        End Get
    End Property

#End Region ' FilterOperatorDropDownItems

#Region "FilterOperatorDefaultValue"

    ''' <summary>
    ''' Resolves which operator the filter row starts with, falling back to the type-based cached
    ''' default.
    ''' </summary>
    Friend ReadOnly Property FilterOperatorDefaultValueResolved() As FilterOperatorDefaultValue
        Get
            If Me.ShouldSerializeFilterOperatorDefaultValue() Then
                Return Me.FilterOperatorDefaultValue
            End If

            If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperatorDefaultValue() Then
                Return Me.Band.Override.FilterOperatorDefaultValue
            End If

            If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperatorDefaultValue() Then
                Return Me.Layout.Override.FilterOperatorDefaultValue
            End If

            Me.VerifyFilterRowRelatedCache()
            Return Me.cachedDefaultFilterOperatorDefaultValue
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the type-derived filter defaults only when verifyEditorVersionNumber differs from
    ''' the version last used, so repeated reads between editor changes reuse the cached values.
    ''' </summary>
    Private Sub VerifyFilterRowRelatedCache()
        If Me.verifiedFilterRowCacheVersion <> Me.verifyEditorVersionNumber Then
            ' The version is stored before anything is computed. The Resolved properties read at
            ' the end of this method call back into it, and those nested calls then see a matching
            ' version and return at once instead of recursing.
            Me.verifiedFilterRowCacheVersion = Me.verifyEditorVersionNumber

            ' The location starts as WithOperand and is switched to Hidden further down when there
            ' is at most one operator to choose from.
            Me.cachedDefaultFilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand

            Dim columnDataType As Type = Me.DataType

            ' Numeric and DateTime columns default to Equals and offer the six comparison
            ' operators. DateTime uses the column's own editor for the operand, while numbers get
            ' a Combo.
            If Me.IsColumnNumeric OrElse GetType(DateTime) Is columnDataType Then
                Me.cachedDefaultFilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Equals
                Me.cachedDefaultFilterOperandStyle = If(GetType(DateTime) Is columnDataType, _
                    Infragistics.Win.UltraWinGrid.FilterOperandStyle.UseColumnEditor, _
                    Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo)
                Me.cachedDefaultFilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Equals _
                    Or Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.NotEquals _
                    Or Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.LessThan _
                    Or Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.LessThanOrEqualTo _
                    Or Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.GreaterThan _
                    Or Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.GreaterThanOrEqualTo
            ElseIf GetType(Boolean) Is columnDataType Then
                ' Boolean columns only make sense with Equals, so that is the single item offered,
                ' and the operand uses the column editor.
                Me.cachedDefaultFilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Equals
                Me.cachedDefaultFilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.UseColumnEditor
                Me.cachedDefaultFilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Equals
            Else
                ' All other types, such as strings, default to StartsWith with a Combo operand and
                ' offer every operator.
                Me.cachedDefaultFilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.StartsWith
                Me.cachedDefaultFilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                Me.cachedDefaultFilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.All
            End If

            ' The item that the layout maps to the resolved default operator is ORed in, so the
            ' starting operator is always present in the default drop-down, even when the default
            ' value was set explicitly on the column, band or layout.
            Dim associatedItem As FilterOperatorDropDownItems = Me.Layout.GetAssociatedFilterDropDownItem(Me.FilterOperatorDefaultValueResolved)
            Me.cachedDefaultFilterOperatorDropDownItems = Me.cachedDefaultFilterOperatorDropDownItems Or associatedItem

            ' Counts the set bits of the resolved drop-down items by shifting right until nothing
            ' is left. For example, bits 1011 count as 3 and bits 0100 count as 1.
            Dim itemBits As Integer = CInt(Me.FilterOperatorDropDownItemsResolved)
            Dim itemCount As Integer = 0
            While itemBits <> 0
                If (1 And itemBits) <> 0 Then
                    itemCount += 1
                End If
                itemBits >>= 1
            End While

            ' With zero or one operator there is nothing for the user to pick, so the default
            ' location hides the operator UI. An explicit location setting still wins in
            ' FilterOperatorLocationResolved.
            If itemCount <= 1 Then
                Me.cachedDefaultFilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Hidden
            End If
        End If
    End Sub

#End Region ' FilterOperatorDefaultValue

#Region "FilterComparisonType"

    ''' <summary>
    ''' Determines whether the values are compared in a case-sensitive or case-insensitive manner when filtering.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">By default, this property is set to <b>Default</b>, which resolves to <b>CaseInsensitive</b> unless
    ''' the band or layout override specifies otherwise.</p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraGridOverride_P_FilterComparisonType")> _
    <LocalizedCategory("LC_Behavior")> _
    Public Property FilterComparisonType() As FilterComparisonType
        Get

            ' Returns the raw stored value, Default included; code that needs the effective
            ' comparison reads FilterComparisonTypeResolved.
            Return Me._filterComparisonType
        End Get
        Set(ByVal value As FilterComparisonType)
            ' An unchanged value returns before validation, so no notification is raised.
            If value = Me._filterComparisonType Then
                Return
            End If

            GridUtils.ValidateEnum("FilterComparisonType", GetType(FilterComparisonType), value)

            Me._filterComparisonType = value

            Me.NotifyPropChange(PropertyIds.FilterComparisonType, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Returns true if the FilterComparisonType property has been set to a non-default value.
    ''' </summary>
    Protected Friend Function ShouldSerializeFilterComparisonType() As Boolean
        ' Default is the unset state, so any other value is written by the designer.
        Return Not (Infragistics.Win.UltraWinGrid.FilterComparisonType.Default = Me._filterComparisonType)
    End Function

    ''' <summary>
    ''' Resets the <see cref="FilterComparisonType"/> property to its default value.
    ''' </summary>
    ''' <seealso cref="FilterComparisonType"/>
    Public Sub ResetFilterComparisonType()
        Me.FilterComparisonType = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default
    End Sub

#Region "FilterComparisonTypeResolved"

    Friend ReadOnly Property FilterComparisonTypeResolved() As FilterComparisonType
        Get
            ' Walks column, band override, layout override, moving to the next level only while
            ' the value is still Default. For example, column Default with band override
            ' CaseSensitive gives CaseSensitive, and the layout is never read.
            Dim productionValue As FilterComparisonType = Me.FilterComparisonType

            If productionValue = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default Then
                ' A band override that exists but holds Default leaves productionValue at Default,
                ' so the layout override is still consulted.
                If Me._band.HasOverride Then
                    productionValue = Me._band.Override.FilterComparisonType
                End If

                If productionValue = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default Then
                    If Me._band.Layout.HasOverride Then
                        productionValue = Me._band.Layout.Override.FilterComparisonType
                    End If
                End If
            End If


            ' When every level is Default, filtering compares without regard to case. Sorting, by
            ' contrast, falls back to CaseSensitive in SortComparisonTypeResolved.
            If productionValue = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default Then
                Return Infragistics.Win.UltraWinGrid.FilterComparisonType.CaseInsensitive
            Else
                Return productionValue
            End If

        End Get
    End Property
#End Region ' FilterComparisonTypeResolved

#End Region ' FilterComparisonType

#Region "FilterClearButtonVisible"

    ''' <summary>
    ''' Determines whether the filter clear button appear on cells in this column.
    ''' </summary>
    '''<remarks>
    ''' <p class="body">By default, this property is set to <b>Default</b>, which means that the column will inherit its actual value from its parent's
    ''' <see cref="UltraGridOverride.FilterClearButtonVisible"/> property.</p>
    ''' </remarks>
    ''' <seealso cref="UltraGridOverride.FilterClearButtonVisible"/>
    <LocalizedCategory("LC_Behavior")> _
    <LocalizedDescription("LD_UltraGridColumn_P_FilterClearButtonVisible")> _
    Public Property FilterClearButtonVisible() As DefaultableBoolean
        Get

            Return Me._filterClearButtonVisible
        End Get
        Set(ByVal value As DefaultableBoolean)
            If value = Me._filterClearButtonVisible Then
                Return
            End If

            GridUtils.ValidateEnum("FilterClearButtonVisible", GetType(DefaultableBoolean), value)

            Me._filterClearButtonVisible = value

            Me.NotifyPropChange(PropertyIds.FilterClearButtonVisible, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Returns true if the FilterClearButtonVisible property has been set to a non-default value.
    ''' </summary>
    Protected Friend Function ShouldSerializeFilterClearButtonVisible() As Boolean
        ' Any True or False setting counts as non-default and is serialized.
        Return DefaultableBoolean.Default <> FilterClearButtonVisible
    End Function

    ''' <summary>
    ''' Resets the <see cref="FilterClearButtonVisible"/> property to its default value.
    ''' </summary>
    Public Sub ResetFilterClearButtonVisible()
        FilterClearButtonVisible = DefaultableBoolean.Default
    End Sub

#Region "FilterClearButtonVisibleResolved"

    ''' <summary>
    ''' An explicit True or False on the column decides the result directly. Only Default defers to
    ''' the band.
    ''' </summary>
    Friend ReadOnly Property FilterClearButtonVisibleResolved() As Boolean
        Get
            If Me._filterClearButtonVisible <> DefaultableBoolean.Default Then
                Return (Me._filterClearButtonVisible = DefaultableBoolean.True)
            End If

            ' With Default, the button shows in cells only when the band's resolved clear-button
            ' location includes cells, that is Cell or RowAndCell; any other location gives False.
            Dim filterClearButtonLocationResolved As FilterClearButtonLocation = Me._band.FilterClearButtonLocationResolved
            Return filterClearButtonLocationResolved = FilterClearButtonLocation.Cell OrElse filterClearButtonLocationResolved = FilterClearButtonLocation.RowAndCell
        End Get
    End Property
#End Region ' FilterClearButtonVisibleResolved

#End Region ' FilterClearButtonVisible

#Region "ValueConstraint Properties"

    ''' <summary>
    ''' Created on first access so the constraint properties below never see Nothing; reading any of
    ''' them is enough to allocate it.
    ''' </summary>
    Friend ReadOnly Property Constraint() As ValueConstraint
        Get
            If Me.valueConstraint Is Nothing Then
                Me.valueConstraint = New ValueConstraint()
            End If
            Return Me.valueConstraint
        End Get
    End Property

#Region "Constraint Properties (MaxLength, MaxValueExclusive, MinLength, MinValueExclusive)"
    ''' <summary>
    ''' Gets or sets an integer value which indicates the maximum length of the text that can be entered into cells in the column.
    ''' </summary>
    <Description("The maximum length of the text that can be entered into a cell.")> _
    <Category("Behavior")> _
    Public Property MaxLength() As Integer
        Get
            ' An unbound column always reports the stored constraint value. A bound column reports
            ' the stored value only when one has been set, otherwise the MaxLength of its
            ' DataColumn, otherwise 0. For example, a bound column without a setting whose
            ' DataColumn has MaxLength 50 returns 50.
            If Me.bound = False Then
                Return Me.Constraint.MaxLength
            End If

            If Me.ShouldSerializeMaxLength() Then
                Return Me.Constraint.MaxLength
            End If

            Dim col As DataColumn = Me.GetDataColumn()
            If Not col Is Nothing Then
                Return col.MaxLength
            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            ' Negative lengths are rejected with ArgumentOutOfRangeException; 0 is accepted and is
            ' what ResetMaxLength writes.
            If value < 0 Then
                Throw New ArgumentOutOfRangeException("MaxLength", value, Infragistics.Shared.SR.GetString("LER_ArgumentException_15"))
            End If

            ' Unlike the other constraint setters, this one assigns and notifies even when the
            ' value has not changed.
            Me.Constraint.MaxLength = value

            ' mark it as not provided by xsd
            If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxLength) <> 0 Then
                Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.MaxLength
            End If

            Me.NotifyPropChange(PropertyIds.MaxLengthColumn)
        End Set
    End Property

    ''' <summary>
    ''' Serialization follows the constraint's HasMaxLength flag, not the value returned by the
    ''' getter, so a length taken from the DataColumn is not written out.
    ''' </summary>
    Protected Friend Function ShouldSerializeMaxLength() As Boolean
        Return Me.Constraint.HasMaxLength
    End Function

    ''' <summary>
    ''' Goes through the setter, so resetting also clears the MaxLength xsd bit and raises a
    ''' property change.
    ''' </summary>
    Public Sub ResetMaxLength()
        Me.MaxLength = 0
    End Sub

    ''' <summary>
    ''' Gets or sets an object which represents the maximum value which can be entered into cells in the column (to be compared exclusively). If set to a non-null value, then the user will not be able to enter a value which is greater than or equal to this value.
    ''' </summary>
    <Description("The first value greater than the maximum value that can be entered in the cell")> _
    <Category("Behavior")> _
    <Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter))> _
    <Localizable(True)> _
    Public Property MaxValueExclusive() As Object
        Get
            Return Me.Constraint.MaxExclusive
        End Get
        Set(ByVal Value As Object)
            ' IsNot compares references, so an equal value in a different boxed instance still
            ' counts as a change. For example, setting the Integer 5 twice boxes two objects and
            ' notifies both times.
            If Me.Constraint.MaxExclusive IsNot Value Then
                Me.Constraint.MaxExclusive = Value

                ' mark it as not provided by xsd
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxExclusive) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.MaxExclusive
                End If

                Me.NotifyPropChange(PropertyIds.MaxValueExclusive)
            End If
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaxValueExclusive()
        ' Goes through the setter, so the xsd bit is cleared and a change is raised whenever a
        ' bound was present.
        Me.MaxValueExclusive = Nothing
    End Sub

    ''' <summary>
    ''' Whether the bound is written depends only on Utils.IsSafelySerializable for the current
    ''' value.
    ''' </summary>
    Protected Friend Function ShouldSerializeMaxValueExclusive() As Boolean
        Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MaxValueExclusive)
    End Function

    ''' <summary>
    ''' Gets or sets an integer value which indicates the minimum length of the text that can be entered into cells in the column.
    ''' </summary>
    <Category("Behavior")> _
    <Description("The minimum number of characters allowed in the cell value.")> _
    Public Property MinLength() As Integer
        Get
            Return Me.Constraint.MinLength
        End Get
        Set(ByVal Value As Integer)
            ' Only a changed length updates the constraint, clears the xsd bit and raises the
            ' notification.
            If Me.Constraint.MinLength <> Value Then
                Me.Constraint.MinLength = Value

                ' mark it as not provided by xsd
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinLength) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.MinLength
                End If

                Me.NotifyPropChange(PropertyIds.MinLengthColumn)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMinLength() As Boolean
        ' Serialization follows the constraint's HasMinLength flag, not a comparison of the value
        ' with 0.
        Return Me.Constraint.HasMinLength
    End Function

    Public Sub ResetMinLength()
        Me.MinLength = 0
    End Sub

    ''' <summary>
    ''' Gets or sets an object which represents the minimum value which can be entered into cells in the column (to be compared exclusively). If set to a non-null value, then the user will not be able to enter a value which is less than or equal to this value.
    ''' </summary>
    <Category("Behavior")> _
    <Localizable(True)> _
    <Description("The first value less than the minimum value that can be entered in the cell")> _
    <Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter))> _
    Public Property MinValueExclusive() As Object
        Get
            Return Me.Constraint.MinExclusive
        End Get
        Set(ByVal Value As Object)
            ' The same reference comparison as MaxValueExclusive applies, so equal values boxed
            ' separately still trigger an update.
            If Me.Constraint.MinExclusive IsNot Value Then
                Me.Constraint.MinExclusive = Value

                ' mark it as not provided by xsd
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinExclusive) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.MinExclusive
                End If

                Me.NotifyPropChange(PropertyIds.MinValueExclusive)
            End If
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMinValueExclusive()
        Me.MinValueExclusive = Nothing
    End Sub

    Protected Friend Function ShouldSerializeMinValueExclusive() As Boolean
        ' Like the maximum bound, the lower bound is serialized according to
        ' Utils.IsSafelySerializable for its current value.
        Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MinValueExclusive)
    End Function

    ''' <summary>
    ''' Gets or sets a regular expression which is used to validate the contents of cells in the column. If set to a non-empty string, the user will not be able to enter text into a cell in the column which does not conform to the given regular expression.
    ''' </summary>
    <Category("Behavior")> _
    <Editor(GetType(Infragistics.Win.Design.RegexUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <Description("A regular expression to which the cell values must conform.")> _
    Public Property RegexPattern() As String
        Get
            Return Me.Constraint.RegexPattern
        End Get
        Set(ByVal Value As String)
            ' The shared String.Equals accepts Nothing on either side; Nothing and an empty string
            ' count as different, so switching between them raises a change.
            If Not String.Equals(Me.Constraint.RegexPattern, Value) Then
                Me.Constraint.RegexPattern = Value

                ' mark it as not provided by xsd
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.RegexPattern) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.RegexPattern
                End If

                Me.NotifyPropChange(PropertyIds.RegexPattern)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeRegexPattern() As Boolean
        ' Serialization depends on the constraint's HasRegexPattern flag.
        Return Me.Constraint.HasRegexPattern
    End Function

    Public Sub ResetRegexPattern()
        ' Resetting writes Nothing through the setter, so it also clears the RegexPattern xsd bit
        ' and notifies.
        Me.RegexPattern = Nothing
    End Sub
#End Region ' Constraint Properties (MaxLength, MaxValueExclusive, MinLength, MinValueExclusive)

#Region "XsdSuppliedConstraints"
    ''' <summary>
    ''' Bit set of XsdConstraintFlags. Each constraint setter above clears only its own bit when it
    ''' makes a change, so the bits that remain are the ones whose constraint has not been assigned
    ''' through these properties since they were set.
    ''' </summary>
    Friend Property XsdSuppliedConstraints() As XsdConstraintFlags
        Get
            Return Me._xsdSuppliedConstraints
        End Get
        Set(ByVal Value As XsdConstraintFlags)
            Me._xsdSuppliedConstraints = Value
        End Set
    End Property
#End Region ' XsdSuppliedConstraints

#End Region ' ValueConstraint Properties

#Region "GroupByMode"

    ''' <summary>
    ''' Determines how the groups will be calculated for this column.
    ''' </summary>
    <Category("Behavior")> _
    <Description("Determines how the groups will be calculated for this column.")> _
    Public Property GroupByMode() As GroupByMode
        Get
            Return Me._groupByMode
        End Get
        Set(ByVal value As GroupByMode)
            ' Compared against the current value before validating, so assigning the same value
            ' does nothing.
            If Me.GroupByMode <> value Then
                GridUtils.ValidateEnum(GetType(GroupByMode), value)

                Me._groupByMode = value

                Me.NotifyPropChange(PropertyIds.GroupByMode)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if the GroupByMode property has been set to a non-default value.
    ''' </summary>
    Protected Friend Function ShouldSerializeGroupByMode() As Boolean
        ' Any value other than Default is written by the designer.
        Return Not (Infragistics.Win.UltraWinGrid.GroupByMode.Default = Me._groupByMode)
    End Function

    ''' <summary>
    ''' Resets the <see cref="GroupByMode"/> property to its default value.
    ''' </summary>
    Public Sub ResetGroupByMode()
        Me.GroupByMode = Infragistics.Win.UltraWinGrid.GroupByMode.Default
    End Sub

#Region "GroupByModeResolved"

    ''' <summary>
    ''' Consults only the column; no band or layout setting is involved, and Default resolves to
    ''' Value.
    ''' </summary>
    Friend ReadOnly Property GroupByModeResolved() As GroupByMode
        Get
            If Me.GroupByMode <> Infragistics.Win.UltraWinGrid.GroupByMode.Default Then
                Return Me.GroupByMode
            End If

            Return Infragistics.Win.UltraWinGrid.GroupByMode.Value
        End Get
    End Property

#End Region ' GroupByModeResolved

#End Region ' GroupByMode

#Region "GroupByEvaluator"
#Region "GroupByEvaluatorResolved"

    ''' <summary>
    ''' An explicitly assigned evaluator is used as is; otherwise
    ''' GroupByEvaluatorFactory.CreateEvaluator is asked on every access, and nothing is cached
    ''' here.
    ''' </summary>
    Friend ReadOnly Property GroupByEvaluatorResolved() As IGroupByEvaluator
        Get
            If Not Me.GroupByEvaluator Is Nothing Then
                Return Me.GroupByEvaluator
            End If

            Return GroupByEvaluatorFactory.CreateEvaluator(Me)
        End Get
    End Property

#End Region ' GroupByEvaluatorResolved

#End Region ' GroupByEvaluator

#Region "SortComparisonType"

    ''' <summary>
    ''' Determines the type of sorting which will be performed on the column.
    ''' </summary>
    <Description("Determines the type of sorting which will be performed the column.")> _
    <Category("Behavior")> _
    Public Property SortComparisonType() As SortComparisonType
        Get
            Return Me._sortComparisonType
        End Get
        Set(ByVal value As SortComparisonType)
            ' An unchanged value skips validation and notification.
            If Me.SortComparisonType <> value Then
                GridUtils.ValidateEnum(GetType(SortComparisonType), value)

                Me._sortComparisonType = value

                Me.NotifyPropChange(PropertyIds.SortComparisonType)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if the SortComparisonType property has been set to a non-default value.
    ''' </summary>
    Protected Friend Function ShouldSerializeSortComparisonType() As Boolean
        ' Any value other than Default is written by the designer.
        Return Not (Infragistics.Win.UltraWinGrid.SortComparisonType.Default = Me._sortComparisonType)
    End Function

    ''' <summary>
    ''' Resets the <see cref="SortComparisonType"/> property to its default value.
    ''' </summary>
    Public Sub ResetSortComparisonType()
        Me.SortComparisonType = Infragistics.Win.UltraWinGrid.SortComparisonType.Default
    End Sub

#Region "SortComparisonTypeResolved"

    ''' <summary>
    ''' Column, then band override, then layout override, taking the first value that is not
    ''' Default. Band and layout are null-checked here, so a detached column still resolves to the
    ''' CaseSensitive fallback.
    ''' </summary>
    Friend ReadOnly Property SortComparisonTypeResolved() As SortComparisonType
        Get
            If Me.SortComparisonType <> Infragistics.Win.UltraWinGrid.SortComparisonType.Default Then
                Return Me.SortComparisonType
            End If

            If Not Me.Band Is Nothing AndAlso Me.Band.HasOverride AndAlso _
              Me.Band.Override.SortComparisonType <> Infragistics.Win.UltraWinGrid.SortComparisonType.Default Then
                Return Me.Band.Override.SortComparisonType
            End If

            If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing AndAlso Me.Band.Layout.HasOverride AndAlso _
              Me.Band.Layout.Override.SortComparisonType <> Infragistics.Win.UltraWinGrid.SortComparisonType.Default Then
                Return Me.Band.Layout.Override.SortComparisonType
            End If

            Return Infragistics.Win.UltraWinGrid.SortComparisonType.CaseSensitive
        End Get
    End Property

#End Region ' SortComparisonTypeResolved

#End Region ' SortComparisonType

#End Region ' Properties

    Private Shared ReadOnly MinColWidthSetting As Integer = 10

#Region "TraverseRowsCallback"
    ''' <summary>
    ''' Row visitor used to measure column content width. Returning True from ProcessRow continues
    ''' the traversal, and returning False ends it. After traversal, the width field holds the
    ''' widest text found, capped at maxWidth.
    ''' </summary>
    Private Class TraverseRowsCallback
        Implements RowsCollection.IRowCallback

        ''' <summary>
        ''' Set in the constructor from the column's Band; ProcessRow itself works only through
        ''' column.
        ''' </summary>
        Private band As UltraGridBand = Nothing
        Private column As UltraGridColumn = Nothing
        Private nRows As Integer = 0
        Private calculatedRowCount As Integer = 0
        ''' <summary>
        ''' Friend so the code that runs the traversal can read the measured width once rows have
        ''' been processed.
        ''' </summary>
        Friend width As Integer = 0
        Private maxWidth As Integer = 0
        Private gr As Graphics = Nothing
        Private stringFormat As StringFormat = Nothing

        ''' <summary>
        ''' Used as a set keyed by each row's parent RowsCollection, with DBNull.Value as a
        ''' placeholder, so the summary width of each collection is measured once.
        ''' </summary>
        Private rowsCollectionSummaryWidthCalculated As New Hashtable()

        ''' <summary>
        ''' nRows = 0 means every row is visited and summaries are measured too; a positive nRows
        ''' limits how many data rows are measured. maxWidth = 0 means the width is not capped.
        ''' </summary>
        Friend Sub New(ByVal column As UltraGridColumn, ByVal gr As Graphics, ByVal stringFormat As StringFormat, ByVal nRows As Integer, ByVal maxWidth As Integer)
            Me.nRows = nRows
            Me.calculatedRowCount = 0
            Me.band = column.Band
            Me.column = column
            Me.width = 0
            Me.maxWidth = maxWidth
            Me.gr = gr
            Me.stringFormat = stringFormat
        End Sub

        ''' <summary>
        ''' Measures one row's cell text and, where applicable, its collection's summaries, then
        ''' decides whether the traversal should go on.
        ''' </summary>
        Private Function ProcessRow(ByVal row As UltraGridRow) As Boolean Implements RowsCollection.IRowCallback.ProcessRow

            ' Group-by rows hold no cell text for this column; they are skipped, do not count
            ' toward nRows, and the traversal continues.
            If TypeOf row Is UltraGridGroupByRow Then
                Return True
            End If

            Me.calculatedRowCount += 1


            ' Keeps the running maximum, so the final width is that of the widest cell text seen.
            Me.width = Math.Max(Me.width, column.CalculateCellTextWidth(row, Me.gr, Me.stringFormat, Me.maxWidth))

            ' Summary widths are measured only in full-traversal mode, and only for the first data
            ' row of each parent collection.
            If Me.nRows = 0 AndAlso Not rowsCollectionSummaryWidthCalculated.ContainsKey(row.ParentCollection) Then
                rowsCollectionSummaryWidthCalculated.Add(row.ParentCollection, DBNull.Value)
                Me.width = Math.Max(Me.width, column.CalculateMaxSummaryTextWidth(Me.maxWidth, row))
            End If

            ' Once the width passes a positive cap there is nothing more to learn, so it is
            ' clamped and the traversal stops. For example, with maxWidth 200 a 250-pixel cell
            ' sets width to 200 and ends the walk.
            If Me.maxWidth > 0 AndAlso Me.width > Me.maxWidth Then
                Me.width = Me.maxWidth

                ' stop
                Return False
            End If

            ' In limited mode the traversal stops once nRows data rows have been measured. For
            ' example, with nRows 5 it ends after the fifth data row.
            If Me.nRows <> 0 AndAlso Me.calculatedRowCount >= Me.nRows Then
                ' stop
                Return False
            End If

            ' continue
            Return True
        End Function

    End Class
#End Region ' TraverseRowsCallback

End Class ' UltraGridColumn
