' Supplies the built-in fallback for each grid setting, used when the layout's override object has
' no value of its own for that setting, and keeps version counters that mark cached state as
' stale. Nearly every Default property and Get...Default function works the same way: if
' HasOverride is true and the override's ShouldSerialize method reports the setting as set, the
' override's value wins; otherwise a constant is returned, or a value worked out from the band,
' view style, grid type or scroll style. The version bumps cascade: a row filters bump also bumps
' the cell child elements version, which in turn bumps the row child elements version, and the row
' filters bump finally bumps the grand verify version. ClearGroupByColumns and
' BumpSummariesVersion walk the band collection and hand the work to each band.
#Region "Namespaces"
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports Infragistics.Shared

#End Region

Partial Public Class UltraGridLayout

#Region "Data Members"

    ''' <summary>
    ''' Counter exposed through CellChildElementsCacheVersion and incremented by
    ''' BumpCellChildElementsCacheVersion; a holder of an earlier reading can compare it with the
    ''' current value to tell whether cached cell child elements need rebuilding.
    ''' </summary>
    Private cellChildElementsCacheVersionNumber As Integer


    ' parent row filters version - used to determine when to
    ' re-calculate child elements
    '

#End Region 'Data Members

#Region "Resetter Properties"

    ' ro hidden overload
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property AllowAddNewDefault() As AllowAddNew
        Get
            ' The test is whether the override reports AllowAddNew as set, not what its value is,
            ' so an override left unset falls through to Yes; AndAlso stops before overrideObj is
            ' read when HasOverride is False.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowAddNew(), Me.overrideObj.AllowAddNew, AllowAddNew.Yes)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowColMovingDefault() As AllowColMoving
        Get
            ' With no override value set, column moving falls back to WithinBand.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColMoving(), Me.overrideObj.AllowColMoving, AllowColMoving.WithinBand)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowColSizingDefault() As AllowColSizing
        Get
            ' With no override value set, column sizing falls back to Synchronized.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColSizing(), Me.overrideObj.AllowColSizing, AllowColSizing.Synchronized)
        End Get
    End Property

    ''' <summary>
    ''' Unlike most neighbours this property carries no designer attributes, and its getter reads
    ''' through the Override property rather than the overrideObj field, after the same HasOverride
    ''' check.
    ''' </summary>
    Friend ReadOnly Property ColumnAutoSizeModeDefault() As ColumnAutoSizeMode
        Get
            ' With no override value set, the auto-size mode falls back to VisibleRows.
            Return If(Me.HasOverride AndAlso Me.Override.ShouldSerializeColumnAutoSizeMode(), Me.Override.ColumnAutoSizeMode, ColumnAutoSizeMode.VisibleRows)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowColSwappingDefault() As AllowColSwapping
        Get
            ' With no override value set, column swapping falls back to NotAllowed.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColSwapping(), Me.overrideObj.AllowColSwapping, AllowColSwapping.NotAllowed)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowDeleteDefault() As DefaultableBoolean
        Get
            ' Deleting falls back to True when the override leaves it unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowDelete(), Me.overrideObj.AllowDelete, DefaultableBoolean.[True])
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowGroupMovingDefault() As AllowGroupMoving
        Get
            ' Group moving mirrors column moving and falls back to WithinBand.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupMoving(), Me.overrideObj.AllowGroupMoving, AllowGroupMoving.WithinBand)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowGroupSwappingDefault() As AllowGroupSwapping
        Get
            ' Group swapping mirrors column swapping and falls back to NotAllowed.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupSwapping(), Me.overrideObj.AllowGroupSwapping, AllowGroupSwapping.NotAllowed)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowGroupByDefault() As DefaultableBoolean
        Get
            ' Group-by falls back to True when the override leaves it unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupBy(), Me.overrideObj.AllowGroupBy, DefaultableBoolean.[True])
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowFilterModeDefault() As RowFilterMode
        Get
            'RowFilterMode.AllRowsInBand should be the only mode supported for fixed header views.
            If Me.ViewStyleImpl IsNot Nothing AndAlso Me.ViewStyleImpl.HasFixedHeaders Then
                ' This check runs before the override is consulted, so an explicitly set
                ' RowFilterMode is ignored whenever the view style has fixed headers; when
                ' ViewStyleImpl is Nothing the override path below is used.
                Return RowFilterMode.AllRowsInBand
            End If

            ' Without fixed headers, an unset override yields SiblingRowsOnly.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowFilterMode(), _
                Me.overrideObj.RowFilterMode, RowFilterMode.SiblingRowsOnly)
        End Get
    End Property

    Friend ReadOnly Property RowFilterActionDefault() As RowFilterAction
        Get
            ' An unset override yields HideFilteredOutRows.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowFilterAction(), _
                Me.overrideObj.RowFilterAction, RowFilterAction.HideFilteredOutRows)
        End Get
    End Property

    Friend ReadOnly Property AllowRowSummariesDefault() As AllowRowSummaries
        Get
            ' Row summaries fall back to False when the override leaves them unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowRowSummaries(), _
                Me.overrideObj.AllowRowSummaries, AllowRowSummaries.[False])
        End Get
    End Property

    Friend ReadOnly Property SummaryFooterCaptionVisibleDefault() As Boolean
        Get
            ' Result is True unless all three hold: an override exists, it reports the setting as
            ' set, and that value is False. Example: an override set to Default gives Not (False =
            ' Default), which is True, so only an explicit False hides the caption; the result is
            ' a plain Boolean, not a DefaultableBoolean.
            Return Not Me.HasOverride OrElse Not Me.Override.ShouldSerializeSummaryFooterCaptionVisible() OrElse Not (DefaultableBoolean.[False] = Me.Override.SummaryFooterCaptionVisible)
        End Get
    End Property

    ''' <summary>
    ''' The fallback depends on the band: False when the band resolves to row layout, True
    ''' otherwise.
    ''' </summary>
    Friend Function GetGroupByColumnsHiddenDefault(ByVal band As UltraGridBand) As DefaultableBoolean
        ' band is read only when the override supplies no value, and it is not checked for
        ' Nothing, so callers reaching the fallback must pass a real band.
        Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByColumnsHidden(), _
            Me.overrideObj.GroupByColumnsHidden, If(band.UseRowLayoutResolved, DefaultableBoolean.[False], DefaultableBoolean.[True]))
    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property GroupByRowPaddingDefault() As Integer
        Get
            ' Group-by row padding falls back to 1 when the override leaves it unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowPadding(), Me.overrideObj.GroupByRowPadding, 1)
        End Get
    End Property

    ''' <summary>
    ''' Removes group-by columns from every band by calling each band's own ClearGroupByColumns;
    ''' does nothing when the layout has no band collection.
    ''' </summary>
    Public Sub ClearGroupByColumns()
        If Me.Bands Is Nothing Then
            Return
        End If

        ' The upper bound Bands.Count - 1 is evaluated once when the loop starts; with zero bands
        ' the body never runs.
        For i As Integer = 0 To Me.Bands.Count - 1
            Dim band As UltraGridBand = Me.Bands(i)
            band.ClearGroupByColumns()
        Next
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property GroupByRowDescriptionMaskDefault() As String
        Get
            ' The fallback is a resource string looked up by key through SR.GetString, so its text
            ' comes from the resources, not from this code.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowDescriptionMask(), _
                Me.overrideObj.GroupByRowDescriptionMask, SR.GetString("LDR_Layout_mask"))
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property AllowUpdateDefault() As DefaultableBoolean
        Get
            ' Updating falls back to True when the override leaves it unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowUpdate(), _
                Me.overrideObj.AllowUpdate, DefaultableBoolean.[True])
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property BorderStyleRowDefault() As UIElementBorderStyle
        Get
            ' Row borders fall back to the Default border style.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleRow(), _
                Me.overrideObj.BorderStyleRow, UIElementBorderStyle.[Default])
        End Get
    End Property


    ' ro hidden overload
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property BorderStyleSummaryFooterDefault() As UIElementBorderStyle
        Get
            ' Summary footer borders fall back to the Default border style.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryFooter(), _
                Me.overrideObj.BorderStyleSummaryFooter, UIElementBorderStyle.[Default])

        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property BorderStyleSummaryValueDefault() As UIElementBorderStyle
        Get
            ' Summary value borders fall back to the Default border style.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryValue(), _
                Me.overrideObj.BorderStyleSummaryValue, UIElementBorderStyle.[Default])
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property BorderStyleSummaryFooterCaptionDefault() As UIElementBorderStyle
        Get
            ' The fallback chains to BorderStyleSummaryValueDefault, so when the caption style is
            ' unset but the summary value style is set on the override, the caption takes the
            ' summary value's style.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryFooterCaption(), _
                Me.overrideObj.BorderStyleSummaryFooterCaption, Me.BorderStyleSummaryValueDefault)
        End Get
    End Property

    ' ro hidden overload
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend Function GetBorderStyleCellDefault(ByVal band As UltraGridBand) As UIElementBorderStyle
        ' An override value is returned as set, whatever the band's view.
        If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleCell() Then
            Return Me.overrideObj.BorderStyleCell
        End If

        ' band may be Nothing here; Nothing is treated like a non-card band and gives Default,
        ' while a card-view band gives Solid.
        Return If(band IsNot Nothing AndAlso band.CardView, _
            UIElementBorderStyle.Solid, UIElementBorderStyle.[Default])
    End Function

    ' ro hidden overload
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property BorderStyleCardAreaDefault() As UIElementBorderStyle
        Get
            ' Card area borders fall back to Solid.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleCardArea(), _
                Me.overrideObj.BorderStyleCardArea, UIElementBorderStyle.Solid)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property BorderStyleHeaderDefault() As UIElementBorderStyle
        Get
            ' Header borders fall back to Raised.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleHeader(), _
                Me.overrideObj.BorderStyleHeader, UIElementBorderStyle.Raised)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property CellClickActionDefault() As CellClickAction
        Get
            ' Cell clicks fall back to Edit when the override leaves the action unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellClickAction(), _
                Me.overrideObj.CellClickAction, CellClickAction.Edit)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property CellMultiLineDefault() As DefaultableBoolean
        Get
            ' Multi-line cells fall back to False.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellMultiLine(), _
                Me.overrideObj.CellMultiLine, DefaultableBoolean.[False])
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property CellPaddingDefault() As Integer
        Get
            ' Cell padding falls back to 1.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellPadding(), _
                Me.overrideObj.CellPadding, 1)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend Function GetCellSpacingDefault(ByVal band As UltraGridBand) As Integer
        ' Card-view bands fall back to spacing 1; other bands, and a Nothing band, fall back to 0.
        Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellSpacing(), Me.overrideObj.CellSpacing, _
                If(band IsNot Nothing AndAlso band.CardView, 1, 0))
    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property CardSpacingDefault() As Integer
        Get
            ' Card spacing falls back to 3.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCardSpacing(), Me.overrideObj.CardSpacing, 3)
        End Get
    End Property

    Friend ReadOnly Property ColWidthDefault() As Integer
        Get
            ' Unset widths fall back to -1, the same fallback used by RowHeightDefault,
            ' MaxSelectedCellsDefault and MaxSelectedRowsDefault.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeDefaultColWidth(), Me.overrideObj.DefaultColWidth, -1)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowHeightDefault() As Integer
        Get
            ' Unset row heights fall back to -1.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeDefaultRowHeight(), Me.overrideObj.DefaultRowHeight, -1)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property ExpansionIndicatorDefault() As ShowExpansionIndicator
        Get
            ' The expansion indicator falls back to its Default member.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeExpansionIndicator(), _
                Me.overrideObj.ExpansionIndicator, ShowExpansionIndicator.Default)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property HeaderClickActionDefault() As HeaderClickAction
        Get
            ' Unlike most fallbacks here, this one comes from the owning grid's
            ' HeaderClickActionDefault, so _grid must be set whenever the override leaves the
            ' action unset.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeHeaderClickAction(), _
                Me.overrideObj.HeaderClickAction, _
                Me._grid.HeaderClickActionDefault)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property MaxSelectedCellsDefault() As Integer
        Get
            ' Unset cell selection limits fall back to -1.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeMaxSelectedCells(), _
                Me.overrideObj.MaxSelectedCells, -1)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property MaxSelectedRowsDefault() As Integer
        Get
            ' Unset row selection limits fall back to -1.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeMaxSelectedRows(), _
                Me.overrideObj.MaxSelectedRows, -1)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSelectorHeaderStyleDefault() As RowSelectorHeaderStyle
        Get
            ' The row selector header style falls back to ExtendFirstColumn.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectorHeaderStyle(), _
                Me.overrideObj.RowSelectorHeaderStyle, RowSelectorHeaderStyle.ExtendFirstColumn)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSelectorsDefault() As DefaultableBoolean
        Get
            ' Row selectors fall back to True.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectors(), _
                Me.overrideObj.RowSelectors, DefaultableBoolean.[True])
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSizingDefault() As RowSizing
        Get
            ' The fallback is the enum member spelled Sychronized, as declared on RowSizing.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizing(), Me.overrideObj.RowSizing, RowSizing.Sychronized)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSizingAreaDefault() As RowSizingArea
        Get
            ' The row sizing area falls back to RowSelectorsOnly.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizingArea(), _
                Me.overrideObj.RowSizingArea, RowSizingArea.RowSelectorsOnly)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSizingAutoMaxLinesDefault() As Integer
        Get
            ' Auto-sized row line limits fall back to 0.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizingAutoMaxLines(), _
                Me.overrideObj.RowSizingAutoMaxLines, 0)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSpacingBeforeDefault() As Integer
        Get
            ' Spacing before rows falls back to 0, like the other three spacing defaults below.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSpacingBefore(), Me.overrideObj.RowSpacingBefore, 0)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property RowSpacingAfterDefault() As Integer
        Get
            ' Spacing after rows falls back to 0.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSpacingAfter(), Me.overrideObj.RowSpacingAfter, 0)
        End Get
    End Property

    Friend ReadOnly Property GroupByRowSpacingBeforeDefault() As Integer
        Get
            ' Spacing before group-by rows falls back to 0.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowSpacingBefore(), Me.overrideObj.GroupByRowSpacingBefore, 0)
        End Get
    End Property

    Friend ReadOnly Property GroupByRowSpacingAfterDefault() As Integer
        Get
            ' Spacing after group-by rows falls back to 0.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowSpacingAfter(), Me.overrideObj.GroupByRowSpacingAfter, 0)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property SelectTypeCellDefault() As SelectType
        Get
            ' Cell selection falls back to Extended, as do column, row and group-by row selection.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeCell(), _
                Me.overrideObj.SelectTypeCell, SelectType.Extended)
        End Get
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property SelectTypeColDefault() As SelectType
        Get
            ' Column selection falls back to Extended.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeCol(), _
                Me.overrideObj.SelectTypeCol, SelectType.Extended)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Friend ReadOnly Property SelectTypeRowDefault() As SelectType
        Get
            ' Row selection falls back to Extended.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeRow(), _
                Me.overrideObj.SelectTypeRow, SelectType.Extended)
        End Get
    End Property


    ' ro hidden overload
    Friend Function GetRowSelectorWidthDefault(ByVal band As UltraGridBand) As Integer
        ' An override width is returned as set and does not pass through the Math.Max floor
        ' applied to the computed width.
        If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectorWidth() Then
            Return Me.overrideObj.RowSelectorWidth
        End If

        ' The computed width starts from the band's row icon width and grows for each extra item
        ' the selector must show.
        Dim defaultWidth As Integer = UltraGridBand.ROW_SELECTOR_ROW_ICON_WIDTH

        ' Rows that show data error info get 16 more; unlike GetBorderStyleCellDefault, band must
        ' not be Nothing here.
        If band.SupportsDataErrorInfoOnRowsResolved Then
            defaultWidth += 16
        End If

        ' A Button fixed-row indicator adds 13 more.
        If Infragistics.Win.UltraWinGrid.FixedRowIndicator.Button = band.FixedRowIndicatorResolved Then
            defaultWidth += 13
        End If

        ' Row number width is added last, then the total is raised to at least ROW_SELECTOR_WIDTH.
        ' Example: with error info and a Button indicator but no row numbers, the sum is the icon
        ' width plus 29, and the constant minimum is returned only if it is larger.
        defaultWidth += band.GetRowSelectorNumberWidth()

        ' The indicator width needs to atleast be padding around the indicator so atleast
        ' grow the width to that (if the size that time to provide for the indicator was
        ' not enough.
        '
        Return Math.Max(defaultWidth, UltraGridBand.ROW_SELECTOR_WIDTH)
    End Function

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property SelectTypeGroupByRowDefault() As SelectType
        Get
            ' Group-by row selection falls back to Extended.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeGroupByRow(), _
                Me.overrideObj.SelectTypeGroupByRow, SelectType.Extended)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property TipStyleCellDefault() As TipStyle
        Get
            ' An override value is returned as set, whatever the grid type.
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleCell() Then
                Return Me.overrideObj.TipStyleCell
            End If

            ' Cell tips are shown by default only when the owning grid is an UltraGrid; any other
            ' grid type gets Hide.
            Return If(TypeOf Me._grid Is UltraGrid, TipStyle.Show, TipStyle.Hide)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property TipStyleRowConnectorDefault() As TipStyle
        Get
            ' Row connector tips fall back to Show.
            Return If(Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleRowConnector(), _
                Me.overrideObj.TipStyleRowConnector, TipStyle.Show)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property TipStyleScrollDefault() As TipStyle
        Get
            ' An override value is returned as set, whatever the scroll style.
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleScroll() Then
                Return Me.overrideObj.TipStyleScroll
            End If

            ' Scroll tips are hidden by default when scrolling is Immediate and shown for any
            ' other ScrollStyle.
            Return If(Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate = Me.ScrollStyle, TipStyle.Hide, TipStyle.Show)
        End Get
    End Property

    Friend ReadOnly Property CellChildElementsCacheVersion() As Integer
        Get
            ' Read-only view of the counter; it changes only through
            ' BumpCellChildElementsCacheVersion.
            Return Me.cellChildElementsCacheVersionNumber
        End Get
    End Property

    Friend Sub BumpCellChildElementsCacheVersion()
        ' The cell counter is incremented first, then the row counter, so one call marks both cell
        ' and row child element caches stale.
        Me.cellChildElementsCacheVersionNumber += 1

        Me.BumpRowChildElementsCacheVersion()
    End Sub

    Friend ReadOnly Property RowFiltersVersion() As Integer
        Get
            ' Readers keep this value and compare it later to detect a change in row filters.
            Return Me.rowFiltersVersionNumber
        End Get
    End Property

    Friend Sub BumpRowFiltersVersion()
        ' One call here also runs the cell bump, which in turn runs the row bump, and then bumps
        ' the grand verify version, so filter changes invalidate all of those cached states
        ' together.
        Me.rowFiltersVersionNumber += 1

        Me.BumpCellChildElementsCacheVersion()

        Me.BumpGrandVerifyVersion()
    End Sub

#End Region 'Resetter Properties

    ''' <summary>
    ''' Each band with summaries bumps the version on its own summaries collection; the layout calls
    ''' them in band order and keeps no summaries counter of its own in this method.
    ''' </summary>
    Friend Sub BumpSummariesVersion()
        ' Bands that are Nothing or have no summaries are skipped. Unlike ClearGroupByColumns,
        ' this reads the field directly without checking it, so _bands must be
        ' non-Nothing here.
        For Each band As UltraGridBand In Me._bands
            If Not band Is Nothing AndAlso band.HasSummaries Then
                band.Summaries.BumpSummariesVersion()
            End If
        Next
    End Sub

End Class 'UltraGridLayout
