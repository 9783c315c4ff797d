#Region "Imports"

Imports System
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Remoting.Messaging

Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.CalcEngine
Imports System.Windows.Forms
Imports System.Collections


#End Region

Partial Public Class UltraGridColumn

#Region "Private Variables"

    ' SelectTypeCol
    Private _cellDisplayStyle As CellDisplayStyle

    ' Added DefaultCellValue property.

    ' Added ShowInkButton property.
    ' 


    ' Added CalcManager and formula support for UltraGridColumn. Paired with an IFormulaProvider
    ' interface which the UltraGridSummaryValue and other formula-enabled objects implement.
    ' 
    Private _formulaHolder As FormulaHolder

    ' Formula Error Related
    '

    ' Formula Error Related
    '




    Private _mergedCellEvaluator As IMergedCellEvaluator

    ' ReadOnlys on Expandable Cells
    ' 

    ' Added FilterExtensions property on ColumnFilter.
    '

    ' Added FilterExtensions property on ColumnFilter.
    '

    ' Added FilterExtensions property on ColumnFilter.
    '

    ' Added FilterExtensions property on ColumnFilter.
    '

    ' Added FilterExtensions property on ColumnFilter.
    '

    ' Added FilterCellAppearance property on the column object and the layout so this
    ' appearance can be applied to the filter cell in the filter row. This appearance
    ' will layer over the normal cell appearance just like FilterRowAppearance is layered
    ' over normal row appearance.
    '

    ' Made caching generic and also put in a grand column version.
    ' 

#End Region

#Region "Non-Serialized"

    ' SelectTypeCol
    '
    Friend Function GetCellDisplayStyleResolved(cell As UltraGridCell) As CellDisplayStyle
        ' Resolution order is cell, this column, band override, layout override, then a fixed
        ' fallback. Only the column-and-above part is cached, so a cell-level value is checked
        ' first and is never written to the cache.
        If cell IsNot Nothing Then

            ' Check the cell first.
            '
            If cell.CellDisplayStyle <> CellDisplayStyle.UseSpecified Then _
                Return cell.CellDisplayStyle

        End If

        ' Use caching and grand column version.
        ' 
        If Me.Layout.GrandVerifyVersion = Me.verifiedGrandVersion_CellDisplayStyle Then
            ' The cache holds only while the layout's GrandVerifyVersion equals the version
            ' recorded at the last resolution. For example, if both are 12, the stored style is
            ' returned without walking the overrides again.
            Return Me.cachedColumnCellDisplayStyle
        Else
            ' The new version is recorded before the value is recomputed, so every branch below
            ' must assign cachedColumnCellDisplayStyle before it returns, or the next call would
            ' be served a stale value.
            Me.verifiedGrandVersion_CellDisplayStyle = Me.Layout.GrandVerifyVersion
        End If

        ' UseSpecified means unset at this level; any other value set directly on the column wins
        ' over both overrides.
        If Me._cellDisplayStyle <> CellDisplayStyle.UseSpecified Then
            Me.cachedColumnCellDisplayStyle = Me._cellDisplayStyle
            Return Me.cachedColumnCellDisplayStyle
        End If

        ' If we couldn't find in the source column hierarchy, then check the overrides.
        '
        Dim o As UltraGridOverride = If(Me._band.HasOverride, Me._band.Override, Nothing)
        ' ShouldSerializeCellDisplayStyle serves as the test for whether the override explicitly
        ' carries a value, so an override that exists but left this property at its default does
        ' not stop the walk.
        If o IsNot Nothing AndAlso o.ShouldSerializeCellDisplayStyle Then
            Me.cachedColumnCellDisplayStyle = o.CellDisplayStyle
            Return Me.cachedColumnCellDisplayStyle
        End If
        ' The layout-wide override is consulted only after the band override supplied no value.
        o = If(Me._band.Layout.HasOverride, Me._band.Layout.Override, Nothing)
        If o IsNot Nothing AndAlso o.ShouldSerializeCellDisplayStyle Then
            Me.cachedColumnCellDisplayStyle = o.CellDisplayStyle
            Return Me.cachedColumnCellDisplayStyle
        End If

        ' No level specified a style, so a fixed enum value cast from an integer is cached and
        ' returned as the final fallback.
        Me.cachedColumnCellDisplayStyle = CType(3, CellDisplayStyle)
        Return Me.cachedColumnCellDisplayStyle
    End Function

    ''' <summary>
    ''' Returns the embeddableEditor field as is; this accessor does no creation or lookup of its
    ''' own.
    ''' </summary>
    Friend ReadOnly Property InternalEditor() As EmbeddableEditorBase
        Get
            Return Me.embeddableEditor
        End Get
    End Property

#End Region

#Region "DefaultCellValue Property"

    ''' <summary>
    ''' Value given to cells of new add-rows. The getter returns the stored value unchanged; the
    ''' setter either normalizes the value to the column's DataType or rejects it.
    ''' </summary>
    <Editor(GetType(PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    TypeConverter(GetType(PrimitiveTypeConverter))> _
    Public Property DefaultCellValue() As Object
        Get
            Return Me.defaultAddRowCellValue
        End Get
        Set(ByVal value As Object)
            ' The comparison is by reference, so assigning an equal but distinct boxed value still
            ' runs the conversion, the flag clearing and the notification below.
            If Me.defaultAddRowCellValue IsNot value Then

                ' We only want for the default cell value to be a valid type.
                '
                If value IsNot Nothing AndAlso value IsNot System.DBNull.Value AndAlso value.GetType() IsNot Me.DataType Then

                    Dim convertedValue As Object = Me.ConvertValueToDataType(value)

                    ' The converted value is accepted only when it is non-null and its runtime
                    ' type is exactly DataType. A derived type, or a conversion that yields
                    ' Nothing, leads to the ArgumentException.
                    If convertedValue IsNot Nothing AndAlso convertedValue.GetType() Is Me.DataType Then
                        ' Use the converted value. Otherwise it's not possible
                        ' to set empty strings or zero as default cell values when column datatype is
                        ' string.
                        '
                        value = convertedValue
                    Else
                        Throw New ArgumentException(SR.GetString("LER_ArgumentException_16"), "DefaultCellValue")
                    End If
                End If

                Me.defaultAddRowCellValue = value

                ' Clear XsdConstraintFlags.FixedValue and XsdConstraintFlags.DefaultValue
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.DefaultValue) <> 0 Then
                    ' An explicit assignment supersedes a default that came from an XSD schema, so
                    ' the DefaultValue bit is cleared; the FixedValue bit below is cleared for the
                    ' same reason.
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.DefaultValue
                End If

                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.FixedValue) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.FixedValue
                End If

                ' Only a Nothing assignment resets the constraint's fixed value; DBNull or any
                ' other value leaves the constraint untouched.
                If value Is Nothing Then
                    Me.Constraint.ResetFixedValue()
                End If

                Me.NotifyPropChange(PropertyIds.DefaultCellValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing is the unset state; DBNull counts as a real default and is serialized.
    ''' </summary>
    Protected Function ShouldSerializeDefaultCellValue() As Boolean
        Return Not Nothing Is Me.defaultAddRowCellValue
    End Function

    Public Sub ResetDefaultCellValue()
        ' Goes through the setter, so when a value was present the XSD flags are cleared, the
        ' constraint's fixed value is reset and a change notification is raised.
        Me.DefaultCellValue = Nothing
    End Sub

#End Region 'DefaultCellValue Property

#Region "ShowInkButton Property"

    ''' <summary>
    ''' The setter validates only when the value changes. An undefined integer cast to ShowInkButton
    ''' raises InvalidEnumArgumentException before the field is touched.
    ''' </summary>
    <LocalizedDescription("LDR_UltraGridColumn_P_ShowInkButton"), _
    LocalizedCategory("LC_Appearance")> _
    Public Property ShowInkButton() As ShowInkButton
        Get
            Return Me._showInkButton
        End Get
        Set(ByVal value As ShowInkButton)
            If Me._showInkButton <> value Then
                If Not [Enum].IsDefined(GetType(ShowInkButton), value) Then
                    Throw New InvalidEnumArgumentException("ShowInkButton", CInt(value), GetType(ShowInkButton))
                End If

                Me._showInkButton = value
                Me.NotifyPropChange(PropertyIds.ShowInkButton)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeShowInkButton() As Boolean
        ' Default is the unset state that lets ShowInkButtonResolved defer to the overrides.
        Return ShowInkButton.Default <> Me._showInkButton
    End Function

    Public Sub ResetShowInkButton()
        Me.ShowInkButton = ShowInkButton.Default
    End Sub

#End Region ' ShowInkButton Property

#Region "ShowCalculatingText Property"

    ''' <summary>
    ''' Follows the same change, validate, store and notify pattern as ShowInkButton, with
    ''' DefaultableBoolean.Default as the unset value.
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), _
    LocalizedDescription("LDR_UltraGridColumn_P_ShowCalculatingText")> _
    Public Property ShowCalculatingText() As DefaultableBoolean
        Get
            Return Me._showCalculatingText
        End Get
        Set(ByVal value As DefaultableBoolean)
            If Me._showCalculatingText <> value Then
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException("ShowCalculatingText", CInt(value), GetType(DefaultableBoolean))
                End If

                Me._showCalculatingText = value
                Me.NotifyPropChange(PropertyIds.ShowCalculatingText)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeShowCalculatingText() As Boolean
        Return DefaultableBoolean.Default <> Me._showCalculatingText
    End Function

    Public Sub ResetShowCalculatingText()
        Me.ShowCalculatingText = DefaultableBoolean.Default
    End Sub

    ''' <summary>
    ''' Walks column, band override and layout override. Unlike ShowCalculatingTextResolved it has
    ''' no final fallback, so it can still return ShowInkButton.Default when no level sets a value,
    ''' and callers receive that value directly.
    ''' </summary>
    Friend ReadOnly Property ShowInkButtonResolved() As ShowInkButton
        Get
            Dim val As ShowInkButton = Me._showInkButton
            ' HasOverride guards each access so that an override that was never set up is not
            ' read.
            If ShowInkButton.Default = val AndAlso Me._band.HasOverride Then
                val = Me._band.Override.ShowInkButton
            End If
            ' Reached with Default only if neither the column nor the band override set a value;
            ' the layout override then gets the last say.
            If ShowInkButton.Default = val AndAlso Me._band.Layout.HasOverride Then
                val = Me._band.Layout.Override.ShowInkButton
            End If
            Return val
        End Get
    End Property

    ''' <summary>
    ''' Default at every level ends as False, because only an explicit True survives the final
    ''' comparison.
    ''' </summary>
    Friend ReadOnly Property ShowCalculatingTextResolved() As Boolean
        Get
            Dim val As DefaultableBoolean = Me._showCalculatingText

            If DefaultableBoolean.Default = val AndAlso Me._band.HasOverride Then
                val = Me._band.Override.ShowCalculatingText
            End If

            If DefaultableBoolean.Default = val AndAlso Me._band.Layout.HasOverride Then
                val = Me._band.Layout.Override.ShowCalculatingText
            End If

            Return val = DefaultableBoolean.True
        End Get
    End Property

#End Region ' ShowCalculatingText Property

#Region "IEditType.EditType Read-only Property"

    ''' <summary>
    ''' Explicit IEditType implementation reachable only through the interface; the edit type is
    ''' simply the column's DataType.
    ''' </summary>
    Private ReadOnly Property EditType() As System.Type Implements IEditType.EditType
        Get
            Return Me.DataType
        End Get
    End Property

#End Region ' IEditType.EditType Read-only Property

#Region "Formula Related"

    ''' <summary>
    ''' Created on first access and stored in _formulaHolder, so any read of Formula,
    ''' FormulaValueConverter, HasActiveFormula, HasCalcReference or CalcReference allocates the
    ''' holder.
    ''' </summary>
    Friend ReadOnly Property FormulaHolder() As FormulaHolder
        Get
            If Me._formulaHolder Is Nothing Then
                Me._formulaHolder = New FormulaHolder(Me)
            End If

            Return Me._formulaHolder
        End Get
    End Property

    ''' <summary>
    ''' The designer editor is named by an assembly-qualified type string, so no compile-time
    ''' reference to that assembly is needed.
    ''' </summary>
    <Editor("Infragistics.Win.UltraWinCalcManager.FormulaBuilder.FormulaUITypeEditor, Infragistics.Win.UltraWinCalcManager.v5.2.FormulaBuilder, Version=5.2.20052.1039, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", GetType(System.Drawing.Design.UITypeEditor)), _
     MergableProperty(False)> _
    Public Property Formula() As String
        Get
            Return Me.FormulaHolder.Formula
        End Get
        Set(ByVal Value As String)
            ' Surrounding whitespace is trimmed before the comparison; for example, "  [Price] * 2
            ' " is stored as "[Price] * 2". A whitespace-only string becomes an empty string,
            ' which ShouldSerializeFormula treats as no formula.
            If Not Value Is Nothing Then
                Value = Value.Trim()
            End If

            ' The shared String.Equals accepts Nothing on either side, so assigning Nothing over
            ' Nothing is a no-op and raises no notification.
            If Not String.Equals(Me.FormulaHolder.Formula, Value) Then
                Me.FormulaHolder.Formula = Value
                Me.NotifyPropChange(PropertyIds.Formula)
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property FormulaValueConverter() As IFormulaValueConverter
        Get
            Return Me.FormulaHolder.FormulaValueConverter
        End Get
        Set(ByVal value As IFormulaValueConverter)
            ' Passed straight to the holder with no change check or notification, unlike Formula.
            Me.FormulaHolder.FormulaValueConverter = value
        End Set
    End Property

    Protected Function ShouldSerializeFormula() As Boolean
        ' Both Nothing and an empty string count as having no formula.
        Return Not Me.Formula Is Nothing AndAlso Me.Formula.Length > 0
    End Function

    Public Sub ResetFormula()
        ' Goes through the setter, so a notification is raised only when a formula was present.
        Me.Formula = Nothing
    End Sub

    Friend ReadOnly Property HasActiveFormula() As Boolean
        Get
            Return Me.FormulaHolder.HasActiveFormula
        End Get
    End Property

#Region "FormulaErrorValue Property"

    ''' <summary>
    ''' Stored as any object with no conversion to DataType, unlike DefaultCellValue; the change
    ''' check compares by reference.
    ''' </summary>
    <Editor(GetType(PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
     TypeConverter(GetType(PrimitiveTypeConverter))> _
    Public Property FormulaErrorValue() As Object
        Get
            Return Me._formulaErrorValue
        End Get
        Set(ByVal value As Object)
            If Not Me._formulaErrorValue Is value Then
                Me._formulaErrorValue = value
                Me.NotifyPropChange(PropertyIds.FormulaErrorValue)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeFormulaErrorValue() As Boolean
        Return Not Nothing Is Me._formulaErrorValue
    End Function

    Public Sub ResetFormulaErrorValue()
        Me.FormulaErrorValue = Nothing
    End Sub

    Friend ReadOnly Property FormulaErrorValueResolved() As Object
        Get
            ' Maps an unset error value to DBNull, so consumers get a non-null object. IIf
            ' evaluates both branches, which has no effect here because neither branch has side
            ' effects.
            Return IIf(Me._formulaErrorValue Is Nothing, System.DBNull.Value, Me._formulaErrorValue)
        End Get
    End Property

#End Region

    Friend ReadOnly Property CalcReference() As Infragistics.Win.UltraWinGrid.ColumnReference
        Get
            ' The holder's reference is cast to the grid's ColumnReference. CType raises
            ' InvalidCastException for any other reference type, and Nothing passes through
            ' unchanged.
            Return CType(Me.FormulaHolder.CalcReference, Infragistics.Win.UltraWinGrid.ColumnReference)
        End Get
    End Property

    Friend ReadOnly Property HasCalcReference() As Boolean
        Get
            ' Use the property
            Return Me.FormulaHolder.HasCalcReference
        End Get
    End Property

#Region "IFormulaProvider Implementation"

    ''' <summary>
    ''' The IFormulaProvider members are private explicit implementations; the calc participant is
    ''' the grid of this column's layout.
    ''' </summary>
    Private ReadOnly Property Participant() As Infragistics.Win.CalcEngine.IUltraCalcParticipant Implements Infragistics.Win.CalcEngine.IFormulaProvider.Participant
        Get
            Return Me.Layout.Grid
        End Get
    End Property

    Private ReadOnly Property Reference() As Infragistics.Win.CalcEngine.IUltraCalcReference Implements Infragistics.Win.CalcEngine.IFormulaProvider.Reference
        Get
            Return Me.CalcReference
        End Get
    End Property

    Private ReadOnly Property CalcManager() As Infragistics.Win.CalcEngine.IUltraCalcManager Implements Infragistics.Win.CalcEngine.IFormulaProvider.CalcManager
        Get
            ' Reads Layout once into a local so that a column not attached to a layout reports no
            ' calc manager instead of dereferencing Nothing.
            Dim gridLayout As UltraGridLayout = Me.Layout

            If gridLayout Is Nothing Then
                Return Nothing
            End If

            Return gridLayout.CalcManager
        End Get
    End Property

#End Region

    <Browsable(False)> _
    Public ReadOnly Property FormulaAbsoluteName() As String
        Get
            ' Returns Nothing when there is no calc reference; otherwise returns the reference's
            ' absolute name. CalcReference is evaluated twice, each time through the holder.
            If Not Me.CalcReference Is Nothing Then
                Return Me.CalcReference.AbsoluteName
            Else
                Return Nothing
            End If
        End Get
    End Property

#Region "FormulaErrorAppearance Property"

    ' Formula Error Related
    '
    <LocalizedDescription("LDR_UltraGridOverride_P_FormulaErrorAppearance"), _
    LocalizedCategory("LC_Appearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property FormulaErrorAppearance() As AppearanceBase
        Get
            ' The holder is created lazily, and the SubObjectPropChanged handler is attached only
            ' at creation, so it is subscribed once per holder.
            If Me.formulaErrorAppearanceHolder Is Nothing Then
                Me.formulaErrorAppearanceHolder = New AppearanceHolder()
                AddHandler Me.formulaErrorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' The collection is reassigned on every access so the holder follows the layout's
            ' current Appearances; with no layout, the previously assigned collection is kept.
            If Not Me.Layout Is Nothing Then
                Me.formulaErrorAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.formulaErrorAppearanceHolder.Appearance
        End Get
        Set(ByVal Value As AppearanceBase)
            ' The setter proceeds when there is no holder yet, when the holder is empty, or when a
            ' different appearance object is assigned. Re-assigning the object already held is a
            ' no-op with no notification.
            If Me.formulaErrorAppearanceHolder Is Nothing _
                OrElse Not Me.formulaErrorAppearanceHolder.HasAppearance _
                OrElse Not Value Is Me.formulaErrorAppearanceHolder.Appearance Then

                ' Same lazy creation and single handler subscription as in the getter, because the
                ' setter can run before the getter ever has.
                If Me.formulaErrorAppearanceHolder Is Nothing Then
                    Me.formulaErrorAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.formulaErrorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.formulaErrorAppearanceHolder.Collection = Me.Layout.Appearances
                End If
                Me.formulaErrorAppearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.FormulaErrorAppearance)
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property HasFormulaErrorAppearance() As Boolean
        Get
            ' Tests without creating a holder, unlike the FormulaErrorAppearance getter, so checks
            ' made through this property never allocate.
            Return Me.formulaErrorAppearanceHolder IsNot Nothing AndAlso Me.formulaErrorAppearanceHolder.HasAppearance
        End Get
    End Property

    Protected Function ShouldSerializeFormulaErrorAppearance() As Boolean
        ' Requires an assigned appearance and leaves the final decision to the holder's own
        ' ShouldSerialize.
        Return Me.HasFormulaErrorAppearance AndAlso Me.formulaErrorAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetFormulaErrorAppearance()
        ' Notifies only when an appearance was present, so resetting an unset appearance raises
        ' nothing.
        If Me.HasFormulaErrorAppearance Then
            Me.formulaErrorAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.FormulaErrorAppearance)
        End If
    End Sub

#End Region ' FormulaErrorAppearance

    Friend ReadOnly Property IsStillValid() As Boolean
        Get
            ' A column is valid only if it is not disposed, still has a band, has a non-negative
            ' Index and its band is itself still valid. The null test on the band comes before the
            ' band is read.
            Return Not Me.Disposed AndAlso Not Me._band Is Nothing AndAlso Me.Index >= 0 AndAlso Me._band.IsStillValid
        End Get
    End Property

#End Region

#Region "Merged Cells Related"

    <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellAppearance"), _
    LocalizedCategory("LC_Appearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property MergedCellAppearance() As AppearanceBase
        Get
            ' Same lazy holder pattern as FormulaErrorAppearance: create once, subscribe once,
            ' rebind to the layout's Appearances on each access.
            If Me.mergedCellAppearanceHolder Is Nothing Then
                Me.mergedCellAppearanceHolder = New AppearanceHolder()
                AddHandler Me.mergedCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.Layout Is Nothing Then
                Me.mergedCellAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.mergedCellAppearanceHolder.Appearance
        End Get
        Set(ByVal Value As AppearanceBase)
            ' Proceeds unless the very appearance object already held is assigned again.
            If Me.mergedCellAppearanceHolder Is Nothing _
                OrElse Not Me.mergedCellAppearanceHolder.HasAppearance _
                OrElse Not Value Is Me.mergedCellAppearanceHolder.Appearance Then

                If Me.mergedCellAppearanceHolder Is Nothing Then
                    Me.mergedCellAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.mergedCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.mergedCellAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Me.mergedCellAppearanceHolder.Appearance = Value

                Me.NotifyPropChange(PropertyIds.MergedCellAppearance)
            End If
        End Set
    End Property

    Friend ReadOnly Property HasMergedCellAppearance() As Boolean
        Get
            ' Checks without creating the holder, so asking whether a merged-cell appearance
            ' exists never allocates one.
            Return Not Me.mergedCellAppearanceHolder Is Nothing AndAlso Me.mergedCellAppearanceHolder.HasAppearance
        End Get
    End Property

    Protected Function ShouldSerializeMergedCellAppearance() As Boolean
        Return Me.HasMergedCellAppearance AndAlso Me.mergedCellAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetMergedCellAppearance()
        ' Only an existing holder is reset; no holder is created and no notification is raised
        ' here.
        If Not Me.mergedCellAppearanceHolder Is Nothing Then
            Me.mergedCellAppearanceHolder.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Column-level content area for merged cells; Default defers to the overrides and then to a
    ''' layout-dependent fallback in MergedCellContentAreaResolved.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
     LocalizedDescription("LDR_UltraGridOverride_P_MergedCellContentArea"), _
     LocalizedCategory("LC_Appearance")> _
    Public Property MergedCellContentArea() As MergedCellContentArea
        Get
            Return Me._mergedCellContentArea
        End Get
        Set(ByVal Value As MergedCellContentArea)
            If Me._mergedCellContentArea <> Value Then
                If Not [Enum].IsDefined(GetType(MergedCellContentArea), Value) Then
                    Throw New InvalidEnumArgumentException("MergedCellContentArea", CInt(Value), GetType(MergedCellContentArea))
                End If

                Me._mergedCellContentArea = Value
                Me.NotifyPropChange(PropertyIds.MergedCellContentArea)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMergedCellContentArea() As Boolean
        Return MergedCellContentArea.Default <> Me._mergedCellContentArea
    End Function

    Public Sub ResetMergedCellContentArea()
        Me.MergedCellContentArea = MergedCellContentArea.Default
    End Sub

    ''' <summary>
    ''' Column-level merge style; Default defers to the band and layout overrides in
    ''' MergedCellStyleResolved.
    ''' </summary>
    <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellStyle"), _
    LocalizedCategory("LC_Behavior"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property MergedCellStyle() As MergedCellStyle
        Get
            Return Me._mergedCellStyle
        End Get
        Set(ByVal Value As MergedCellStyle)
            If Me._mergedCellStyle <> Value Then
                If Not [Enum].IsDefined(GetType(MergedCellStyle), Value) Then
                    Throw New InvalidEnumArgumentException("MergedCellStyle", CInt(Value), GetType(MergedCellStyle))
                End If

                Me._mergedCellStyle = Value
                Me.NotifyPropChange(PropertyIds.MergedCellStyle)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMergedCellStyle() As Boolean
        Return (MergedCellStyle.Default <> Me._mergedCellStyle)
    End Function

    Public Sub ResetMergedCellStyle()
        Me.MergedCellStyle = MergedCellStyle.Default
    End Sub

    ''' <summary>
    ''' Column-level evaluation type; Default lets MergedCellEvaluationTypeResolved pick a type from
    ''' DataType.
    ''' </summary>
    <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellEvaluationType"), _
    LocalizedCategory("LC_Behavior"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property MergedCellEvaluationType() As MergedCellEvaluationType
        Get
            Return Me._mergedCellEvaluationType
        End Get
        Set(ByVal Value As MergedCellEvaluationType)
            If Me._mergedCellEvaluationType <> Value Then
                If Not [Enum].IsDefined(GetType(MergedCellEvaluationType), Value) Then
                    Throw New InvalidEnumArgumentException("MergedCellEvaluationType", CInt(Value), GetType(MergedCellEvaluationType))
                End If

                Me._mergedCellEvaluationType = Value
                Me.NotifyPropChange(PropertyIds.MergedCellEvaluationType)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMergedCellEvaluationType() As Boolean
        Return (MergedCellEvaluationType.Default <> Me._mergedCellEvaluationType)
    End Function

    Public Sub ResetMergedCellEvaluationType()
        Me.MergedCellEvaluationType = MergedCellEvaluationType.Default
    End Sub

    ''' <summary>
    ''' Custom evaluator compared by reference on assignment; hidden from the designer and not
    ''' serialized.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property MergedCellEvaluator() As IMergedCellEvaluator
        Get
            Return Me._mergedCellEvaluator
        End Get
        Set(ByVal Value As IMergedCellEvaluator)
            If Me._mergedCellEvaluator IsNot Value Then
                Me._mergedCellEvaluator = Value
                Me.NotifyPropChange(PropertyIds.MergedCellEvaluator)
            End If
        End Set
    End Property

    Friend ReadOnly Property IsSorted() As Boolean
        Get
            ' Only Ascending and Descending count as sorted; every other SortIndicator value is
            ' treated as unsorted.
            Return SortIndicator.Ascending = Me._sortIndicator OrElse SortIndicator.Descending = Me._sortIndicator
        End Get
    End Property

    Friend ReadOnly Property MergedCellEnabledResolved() As Boolean
        Get
            ' Merging is on only if the resolved style allows it and no band or column state rules
            ' it out.
            Dim resolved As MergedCellStyle = Me.MergedCellStyleResolved

            ' Never disables merging outright and OnlyWhenSorted requires IsSorted; every other
            ' style falls through to the structural checks below.
            Select Case resolved
                Case MergedCellStyle.Never
                    Return False
                Case MergedCellStyle.OnlyWhenSorted
                    If Not Me.IsSorted Then
                        Return False
                    End If
                    Exit Select
            End Select

            ' AndAlso binds tighter than OrElse, so this reads as four separate disqualifiers:
            ' groups shown with more than one level, a hidden column, card view, or row layout
            ' where this column does not span the full layout height.
            If Me.Band.GroupsDisplayed AndAlso Me.Band.LevelCount > 1 _
                OrElse Me.Hidden _
                OrElse Me.Band.CardView _
                OrElse Me.Band.UseRowLayoutResolved AndAlso Not Me.RowLayoutColumnInfo.SpansEntireLayoutHeight Then

                Return False
            End If

            Return True
        End Get
    End Property

    Friend ReadOnly Property MergedCellStyleResolved() As MergedCellStyle
        Get
            ' Falls back from column to band override to layout override, and to Never when all
            ' are Default, so merging stays off unless some level requests it.
            Dim resolved As MergedCellStyle = Me._mergedCellStyle

            If MergedCellStyle.Default = resolved Then
                If Me.Band.HasOverride Then
                    resolved = Me.Band.Override.MergedCellStyle
                End If

                If MergedCellStyle.Default = resolved Then

                    If Me.Layout.HasOverride Then
                        resolved = Me.Layout.Override.MergedCellStyle
                    End If

                    If MergedCellStyle.Default = resolved Then
                        resolved = MergedCellStyle.Never
                    End If

                End If
            End If

            Return resolved
        End Get
    End Property

    Friend ReadOnly Property MergedCellEvaluationTypeResolved() As MergedCellEvaluationType
        Get
            ' Unlike the other resolvers, this one does not consult the overrides: an explicit
            ' column value wins, otherwise the choice comes from DataType.
            If MergedCellEvaluationType.Default <> Me._mergedCellEvaluationType Then
                Return Me._mergedCellEvaluationType
            End If

            ' For example, a DateTime column with no explicit setting resolves to MergeSameText,
            ' while an Integer column resolves to MergeSameValue.
            If GetType(System.DateTime) IsNot Me.DataType Then
                Return MergedCellEvaluationType.MergeSameValue
            Else
                Return MergedCellEvaluationType.MergeSameText
            End If
        End Get
    End Property

    Friend ReadOnly Property MergedCellContentAreaResolved() As MergedCellContentArea
        Get
            ' Same chain as MergedCellStyleResolved, but the final fallback depends on the layout:
            ' a print layout uses EntireMergedCell and any other layout uses VisibleRect.
            Dim resolved As MergedCellContentArea = Me._mergedCellContentArea

            If MergedCellContentArea.Default = resolved Then
                If Me.Band.HasOverride Then
                    resolved = Me.Band.Override.MergedCellContentArea
                End If

                If MergedCellContentArea.Default = resolved Then

                    If Me.Layout.HasOverride Then
                        resolved = Me.Layout.Override.MergedCellContentArea
                    End If

                    If MergedCellContentArea.Default = resolved Then
                        resolved = If(Me.Layout.IsPrintLayout, MergedCellContentArea.EntireMergedCell, MergedCellContentArea.VisibleRect)
                    End If
                End If
            End If

            Return resolved
        End Get
    End Property

    Friend Function GetMergedCell(row As UltraGridRow) As MergedCell
        ' Returns Nothing without touching the cache when merging is disabled for this column.
        If Not Me.MergedCellEnabledResolved Then
            Return Nothing
        End If

        ' The merged cell is looked up in the MergedCellCache of the collection that holds the
        ' row, passing this column; row must not be Nothing because its ParentCollection is read.
        Return row.ParentCollection.MergedCellCache.GetMergedCell(row, Me, True)
    End Function

    Friend Function AreCellsMerged(row1 As UltraGridRow, row2 As UltraGridRow) As Boolean
        ' Only row1's merged cell is looked up, and the pair counts as merged when that cell
        ' contains row2; a Nothing result for row1 yields False.
        Dim mc As MergedCell = Me.GetMergedCell(row1)
        Return Not mc Is Nothing AndAlso mc.ContainsCell(row2)
    End Function

#End Region ' Merged Cells Related

#Region "SupportDataErrorInfo Property"

    ' ReadOnlys on Expandable Cells
    ' 
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
     LocalizedDescription("LDR_UltraGridOverride_P_SupportDataErrorInfo"), _
     LocalizedCategory("LC_Behavior")> _
    Public Property SupportDataErrorInfo() As DefaultableBoolean
        Get
            Return Me._supportDataErrorInfo
        End Get

        Set(ByVal Value As DefaultableBoolean)
            ' Same change, validate, store and notify pattern as the other DefaultableBoolean
            ' settings.
            If Me._supportDataErrorInfo <> Value Then
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                    Throw New InvalidEnumArgumentException("SupportDataErrorInfo", CInt(Value), GetType(DefaultableBoolean))
                End If

                Me._supportDataErrorInfo = Value

                Me.NotifyPropChange(PropertyIds.SupportDataErrorInfo)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeSupportDataErrorInfo() As Boolean
        Return (DefaultableBoolean.Default <> Me._supportDataErrorInfo)
    End Function

    Public Sub ResetSupportDataErrorInfo()
        Me.SupportDataErrorInfo = DefaultableBoolean.Default
    End Sub

    Friend ReadOnly Property SupportsDataErrorInfoResolved() As Boolean
        Get
            ' An explicit True or False on the column wins; Default defers entirely to the band's
            ' resolved cell setting.
            If Me.ShouldSerializeSupportDataErrorInfo() Then
                Return DefaultableBoolean.True = Me._supportDataErrorInfo
            End If

            Return Me.Band.SupportsDataErrorInfoOnCellsResolved
        End Get
    End Property

#End Region 'SupportDataErrorInfo Property

#Region "Filter Extensions Related"

    ''' <summary>
    ''' Each filter-row setting below validates undefined values through GridUtils.ValidateEnum,
    ''' only after the change check, and notifies with a Nothing second argument.
    ''' </summary>
    <LocalizedDescription("LD_UltraGridOverride_P_FilterEvaluationTrigger")> _
    <LocalizedCategory("LC_Appearance")> _
    Public Property FilterEvaluationTrigger() As FilterEvaluationTrigger
        Get
            Return Me._filterEvaluationTrigger
        End Get
        Set(ByVal Value As FilterEvaluationTrigger)
            If Value <> Me._filterEvaluationTrigger Then
                GridUtils.ValidateEnum("FilterEvaluationTrigger", GetType(FilterEvaluationTrigger), Value)

                Me._filterEvaluationTrigger = Value
                ' Passed in PropChangeInfo.
                '
                Me.NotifyPropChange(PropertyIds.FilterEvaluationTrigger, Nothing)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFilterEvaluationTrigger() As Boolean
        ' Default is the unset value; anything else is written out by the designer.
        Return FilterEvaluationTrigger.Default <> Me._filterEvaluationTrigger
    End Function

    Public Sub ResetFilterEvaluationTrigger()
        Me.FilterEvaluationTrigger = FilterEvaluationTrigger.Default
    End Sub

    <LocalizedDescription("LD_UltraGridOverride_P_FilterOperandStyle")> _
    <LocalizedCategory("LC_Appearance")> _
    Public Property FilterOperandStyle() As FilterOperandStyle
        Get
            Return Me._filterOperandStyle
        End Get
        Set(ByVal Value As FilterOperandStyle)
            If Value <> Me._filterOperandStyle Then
                GridUtils.ValidateEnum("FilterOperandStyle", GetType(FilterOperandStyle), Value)

                Me._filterOperandStyle = Value

                ' This is the only filter setting here that calls DirtyDefaultEditor, and it does
                ' so before NotifyPropChange, so the default editor is already invalidated when
                ' listeners react.
                Me.DirtyDefaultEditor()

                ' Passed in PropChangeInfo.
                '
                Me.NotifyPropChange(PropertyIds.FilterOperandStyle, Nothing)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFilterOperandStyle() As Boolean
        Return FilterOperandStyle.Default <> Me._filterOperandStyle
    End Function

    Public Sub ResetFilterOperandStyle()
        Me.FilterOperandStyle = FilterOperandStyle.Default
    End Sub

    ''' <summary>
    ''' The designer uses a flags-enum editor, so the value is edited as a combination of members.
    ''' </summary>
    <LocalizedDescription("LD_UltraGridOverride_P_FilterOperatorDropDownItems")> _
    <LocalizedCategory("LC_Behavior")> _
    <Editor(GetType(DefaultableFlagsEnumUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property FilterOperatorDropDownItems() As FilterOperatorDropDownItems
        Get
            Return Me._filterOperatorDropDownItems
        End Get
        Set(ByVal Value As FilterOperatorDropDownItems)
            If Value <> Me._filterOperatorDropDownItems Then
                GridUtils.ValidateEnum("FilterOperatorDropDownItems", GetType(FilterOperatorDropDownItems), Value)

                Me._filterOperatorDropDownItems = Value
                ' Passed in PropChangeInfo.
                '
                Me.NotifyPropChange(PropertyIds.FilterOperatorDropDownItems, Nothing)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFilterOperatorDropDownItems() As Boolean
        Return FilterOperatorDropDownItems.Default <> Me._filterOperatorDropDownItems
    End Function

    Public Sub ResetFilterOperatorDropDownItems()
        Me.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Default
    End Sub

    <LocalizedDescription("LD_UltraGridOverride_P_FilterOperatorLocation")> _
    <LocalizedCategory("LC_Appearance")> _
    Public Property FilterOperatorLocation() As FilterOperatorLocation
        Get
            Return Me._filterOperatorLocation
        End Get
        Set(ByVal Value As FilterOperatorLocation)
            ' Same validate, store and notify sequence as the other filter settings, with no
            ' editor invalidation.
            If Value <> Me._filterOperatorLocation Then
                GridUtils.ValidateEnum("FilterOperatorLocation", GetType(FilterOperatorLocation), Value)

                Me._filterOperatorLocation = Value
                ' Passed in PropChangeInfo.
                '
                Me.NotifyPropChange(PropertyIds.FilterOperatorLocation, Nothing)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFilterOperatorLocation() As Boolean
        Return FilterOperatorLocation.Default <> Me._filterOperatorLocation
    End Function

    Public Sub ResetFilterOperatorLocation()
        Me.FilterOperatorLocation = FilterOperatorLocation.Default
    End Sub

    <LocalizedDescription("LD_UltraGridOverride_P_FilterOperatorDefaultValue")> _
    <LocalizedCategory("LC_Appearance")> _
    Public Property FilterOperatorDefaultValue() As FilterOperatorDefaultValue
        Get
            Return Me._filterOperatorDefaultValue
        End Get
        Set(ByVal Value As FilterOperatorDefaultValue)
            ' Same validate, store and notify sequence; Default is the unset value checked by
            ' ShouldSerializeFilterOperatorDefaultValue.
            If Value <> Me._filterOperatorDefaultValue Then
                GridUtils.ValidateEnum("FilterOperatorDefaultValue", GetType(FilterOperatorDefaultValue), Value)

                Me._filterOperatorDefaultValue = Value
                ' Passed in PropChangeInfo.
                '
                Me.NotifyPropChange(PropertyIds.FilterOperatorDefaultValue, Nothing)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFilterOperatorDefaultValue() As Boolean
        Return FilterOperatorDefaultValue.Default <> Me._filterOperatorDefaultValue
    End Function

    Public Sub ResetFilterOperatorDefaultValue()
        Me.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Default
    End Sub

    <LocalizedDescription("LDR_UltraGridOverride_P_FilterCellAppearance"), _
    LocalizedCategory("LC_Appearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property FilterCellAppearance() As AppearanceBase
        Get
            ' The filter cell appearance has its own holder, separate from the column's other
            ' appearances, and follows the same lazy creation and single subscription pattern.
            If Me.filterCellAppearanceHolder Is Nothing Then
                Me.filterCellAppearanceHolder = New AppearanceHolder()
                AddHandler Me.filterCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.Layout Is Nothing Then
                Me.filterCellAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.filterCellAppearanceHolder.Appearance
        End Get
        Set(ByVal Value As AppearanceBase)
            ' Proceeds unless the appearance object already held is assigned again, in which case
            ' nothing is notified.
            If Me.filterCellAppearanceHolder Is Nothing _
                OrElse Not Me.filterCellAppearanceHolder.HasAppearance _
                OrElse Not Value Is Me.filterCellAppearanceHolder.Appearance Then

                If Me.filterCellAppearanceHolder Is Nothing Then
                    Me.filterCellAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.filterCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.filterCellAppearanceHolder.Collection = Me.Layout.Appearances
                End If
                Me.filterCellAppearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.FilterCellAppearance)
            End If
        End Set
    End Property

    Friend ReadOnly Property HasFilterCellAppearance() As Boolean
        Get
            ' Checks without creating the holder, so the test never allocates.
            Return Not Me.filterCellAppearanceHolder Is Nothing AndAlso Me.filterCellAppearanceHolder.HasAppearance
        End Get
    End Property

    Protected Function ShouldSerializeFilterCellAppearance() As Boolean
        Return Me.HasFilterCellAppearance AndAlso Me.filterCellAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetFilterCellAppearance()
        ' Only an existing holder is reset; no holder is created and no notification is raised
        ' here.
        If Not Me.filterCellAppearanceHolder Is Nothing Then
            Me.filterCellAppearanceHolder.Reset()
        End If
    End Sub

#End Region

End Class
