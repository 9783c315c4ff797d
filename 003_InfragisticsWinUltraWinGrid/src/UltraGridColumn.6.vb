' Measures how wide a grid column must be to fit its header, its cells and its summary values, and
' can apply that width. The same part of the class also turns cell values into display text, picks
' the default text alignment, decides whether cell buttons are shown or given space, checks
' whether a cell can be edited, and moves the sort state on a header click.
' PerformAutoResizeHelper combines CalculateHeaderTextWidth and CalculateMaxCellTextWidth. The
' latter measures each row through CalculateCellTextWidth, which gets its text from GetCellText
' and FormatDisplayText. The measuring methods borrow a cached Graphics and release it when done,
' and they dispose any font they built from an appearance, but never the grid's own font.
#Region "Imports"
Imports System.Text
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization
Imports System.Runtime.CompilerServices
Imports System.Security.Permissions
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.UltraWinGrid.TableLayout

#End Region 'Imports


Partial Public Class UltraGridColumn

#Region "Member Variables"
    ''' <summary>
    ''' Backing store for TempSortIndicator. In this part of the class it is read and written only
    ''' through that property.
    ''' </summary>
    Private _tempSortIndicator As SortIndicator

    'NOTE: this is the column's origin relative to the start
    'of the ExclusiveScrollRegion

#End Region

    ''' <summary>
    ''' Returns 0 without measuring when the column, its band, the layout or the grid is gone.
    ''' Otherwise the result is the larger of the header width and the cell width, plus row border
    ''' thickness on the outer columns when row layout is off. For example, header 80 and cells 95
    ''' with border 1 give 96 for a first-only column and 97 for a column that is both first and
    ''' last.
    ''' </summary>
    Friend Function PerformAutoResizeHelper(ByVal rows As RowsCollection, ByVal nRows As Integer, ByVal applyWidth As Boolean, ByVal includeHeader As Boolean, ByVal includeCells As Boolean) As Integer
        If Me.Disposed OrElse Me._band Is Nothing OrElse Me.Layout Is Nothing OrElse Me.Layout.Disposed OrElse Me.Layout.Grid Is Nothing Then
            Return 0
        End If

        ' Use the largest value possible for the ClippedExtent, except when the ClippedExtent is less 
        ' than a certain minimum.
        '
        Dim maxColWidth As Integer = Math.Max(10000, Me.Layout.ActiveColScrollRegion.ClippedExtent)

        ' Both widths start at zero, so a part that is excluded or hidden adds nothing to the
        ' maximum. maxColWidth is never below 10000, so measuring is bounded but rarely clipped.
        Dim cellTextWidth As Integer = 0
        Dim headerTextWidth As Integer = 0

        ' calculate the header text width
        If includeHeader AndAlso Not Me.Header.HiddenResolved Then
            ' A hidden header is never measured, even when includeHeader is true.
            headerTextWidth = CalculateHeaderTextWidth(maxColWidth)
        End If

        ' then determine how wide the cells are...
        cellTextWidth = If(includeCells, Me.CalculateMaxCellTextWidth(maxColWidth, rows, nRows), 0)

        ' When the style is EditButton, add size for the extra button
        If Me.Style = UltraWinGrid.ColumnStyle.EditButton Then
            ' The button allowance is added even when includeCells is false, so an EditButton
            ' column with cells excluded still gets 0 plus the scroll bar width.
            cellTextWidth += SystemInformation.VerticalScrollBarWidth
        End If

        ' Take the maximum of the cell width and header width
        Dim maxWidth As Integer = Math.Max(headerTextWidth, cellTextWidth)

        ' In row layout mode borders are handled by the layout, so no border thickness is added
        ' here.
        If Not Me.Band.UseRowLayoutResolved AndAlso Me.Band.Layout IsNot Nothing Then
            Dim borderThickness As Integer = Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleRowResolved)

            ' Add the borderThickness
            '
            If Me.FirstItem Then
                ' The first item gets the left border and the last item the right one. A single
                ' column that is both gets two border thicknesses.
                maxWidth += borderThickness
            End If

            If Me.LastItem Then
                maxWidth += borderThickness
            End If
        End If

        If applyWidth Then
            Me.Width = maxWidth

            If Me.Band.UseRowLayoutResolved Then

                ' The width is read back from Width after assignment rather than reused from
                ' maxWidth, so the preferred sizes follow whatever the Width property ended up
                ' holding.
                Dim newWidth As Integer = Me.Width

                With Me.RowLayoutColumnInfo

                    ' Only the preferred size of a part that was measured is overwritten, and each
                    ' keeps its current height.
                    If includeCells Then
                        .PreferredCellSize = New Size(newWidth, _
                                                        .PreferredCellSize.Height)
                    End If

                    If includeHeader Then
                        .PreferredLabelSize = New Size(newWidth, _
                                                        .PreferredLabelSize.Height)
                    End If

                End With
            End If
        End If
        Return maxWidth
    End Function

    ''' <summary>
    ''' Adds up the measured caption and fixed allowances: two header borders, the sort indicator
    ''' plus 2 when the band is sorted by this column's key, and the swap, filter and row summaries
    ''' buttons when present. It also adds 11 when a fixed header indicator shows, and the header
    ''' image width. The cached Graphics comes from the layout and goes back to it before returning.
    ''' </summary>
    Friend Function CalculateHeaderTextWidth(ByVal maxColWidth As Integer) As Integer
        Dim graphics As Graphics = Me.Layout.GetCachedGraphics()
        Dim stateResolveData As New AppearanceData()
        Me.Header.ResolveAppearance(stateResolveData)
        Dim font As Font = Me.Layout.Grid.Font
        Dim fontFromAppStyle As Font = Nothing

        ' A new font is built only when the header appearance carries font data. It is disposed
        ' near the end because it belongs to this method, unlike the grid's font.
        If stateResolveData.HasFontData Then
            fontFromAppStyle = stateResolveData.CreateFont(font)

            If Not fontFromAppStyle Is Nothing Then
                font = fontFromAppStyle
            End If
        End If

        ' In the new style libraries, the Band header borders are also used for the
        ' CardCaption
        Dim borderThickness As Integer = Me.Band.HeaderBorderThickness

        ' Measure the text's size
        '
        Dim headerWidth As Integer = Size.Ceiling(DrawUtility.MeasureString(graphics, _
                                                                            Me.Header.Caption, _
                                                                            font, _
                                                                            maxColWidth)).Width

        ' add 2 times for extra borders just to make it look pretty
        headerWidth += (2 * borderThickness)

        ' Sorting is matched by the column key in the band's sorted columns, so space for the
        ' indicator is reserved only while this column takes part in the sort.
        If Me._band.HasSortedColumns AndAlso Me._band.SortedColumns.Exists(Me.Key) Then
            headerWidth += SortIndicatorUIElement.SORTIND_WIDTH + 2
        End If

        If Me.Header IsNot Nothing Then
            If Me.Header.AllowSwapping Then
                headerWidth += SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH
            End If

            If Me.Header IsNot Nothing AndAlso Header.HasFilterIcons Then
                headerWidth += FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
            End If

            If Me.Header.AllowRowSummaries Then
                headerWidth += RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH
            End If

            If Me.Band.UseFixedHeaders AndAlso FixedHeaderIndicator.None <> Me.Header.FixedHeaderIndicatorResolved Then
                headerWidth += 11
            End If

            Dim headerImage As Image = stateResolveData.GetImage(Me.Layout.Grid.ImageList)

            If headerImage IsNot Nothing Then
                Dim headerImageSize As Size = headerImage.Size

                ' An image taller than the header height minus 2 is scaled down keeping its aspect
                ' ratio. For example, header height 20 and a 32x32 image give 32*18/32 = 18, then
                ' 19 after the added space. The check on a height above 2 avoids a zero or
                ' negative target.
                If Me.Header.Height > 2 AndAlso headerImageSize.Height > Me.Header.Height - 2 Then
                    headerImageSize.Width = CInt(Fix(headerImageSize.Width * (CDbl(Me.Header.Height - 2) / CDbl(headerImageSize.Height))))
                End If

                ' Add one for the space
                headerImageSize.Width += 1

                headerWidth += headerImageSize.Width

            End If
        End If

        If Not fontFromAppStyle Is Nothing Then
            fontFromAppStyle.Dispose()
        End If

        ' Returns the borrowed Graphics to the layout cache, which keeps the later measuring calls
        ' able to reuse it.
        Me.Layout.ReleaseCachedGraphics(graphics)

        Return headerWidth
    End Function

    ''' <summary>
    ''' Group-by rows and rows from another band give 0, so they never raise the maximum. Without an
    ''' editor, the cell text is measured in the resolved cell font with cell padding on both sides.
    ''' With an editor, the editor reports its preferred size for the row's height.
    ''' </summary>
    Private Function CalculateCellTextWidth(ByVal row As UltraGridRow, ByVal gr As Graphics, ByVal stringFormat As StringFormat, ByVal maxColWidth As Integer) As Integer
        If TypeOf row Is UltraGridGroupByRow Then
            Return 0
        End If

        If row.Band IsNot Me.Band Then
            Return 0
        End If

        Dim cellTextWidth As Integer = 0

        ' Get the editor since it may be dedicated to just this 
        ' cell
        Dim editor As EmbeddableEditorBase = Me.GetEditor(row)

        If editor Is Nothing Then
            Dim cellSpacing As Integer = Me._band.CellPaddingResolved
            Dim font As Font = Me.Layout.Grid.Font
            Dim fontFromAppearance As Font = Nothing
            Dim cellText As String = Me.GetCellText(row)
            Dim appearance As New AppearanceData

            row.ResolveCellAppearance(Me, appearance)
            If appearance.HasFontData Then
                fontFromAppearance = appearance.CreateFont(font)

                If fontFromAppearance IsNot Nothing Then
                    font = fontFromAppearance
                End If
            End If

            ' Example: padding 2 and a measured width of 40.3 give a ceiling of 41 plus 4, so 45.
            cellTextWidth = (2 * cellSpacing) + Size.Ceiling(DrawUtility.MeasureString(gr, cellText, font, maxColWidth, stringFormat)).Width

            ' A side-aligned image widens the cell by the cell rectangle's height, treating the
            ' image as a square as tall as the cell. A centered image overlaps the text and adds
            ' nothing.
            If appearance.Image IsNot Nothing AndAlso appearance.ImageHAlign <> HAlign.Center Then
                Dim rect As Rectangle
                row.GetCellRect(Me, rect, appearance)
                cellTextWidth += rect.Height
            End If

            If fontFromAppearance IsNot Nothing Then
                fontFromAppearance.Dispose()
            End If

            fontFromAppearance = Nothing
        Else
            ' Use the row's height to calculate the preferred cell size since the row's height
            ' may be greater due to autofit. If auto preview height is non 0, then get rid of
            ' that because otherwise the width calculated may be way too big.
            '
            Dim cellHeight As Integer = row.HeightInsideRowBorders - row.AutoPreviewHeight
            cellTextWidth = editor.GetSize(row.GetEditorOwnerInfo(Me), row, False, _
                True, False, 0, cellHeight).Width
        End If

        Return cellTextWidth
    End Function

    ''' <summary>
    ''' Only font and fore color are resolved from the summary's appearance, since nothing else
    ''' affects the text width. The result is the measured summary text plus two border thicknesses.
    ''' Its Graphics comes from the shared DrawUtility cache rather than the layout's.
    ''' </summary>
    Friend Function CalculateSummaryTextWidth(ByVal maxColWidth As Integer, _
                                              ByVal summaryValue As SummaryValue) As Integer
        Dim graphics As Graphics = DrawUtility.GetCachedGraphics(Me.Layout.Grid)

        Dim stateResolveData As New AppearanceData()
        Dim props As AppearancePropFlags = AppearancePropFlags.FontData Or _
                                           AppearancePropFlags.ForeColor

        summaryValue.ResolveAppearance(stateResolveData, props)

        Dim font As Font = Me.Layout.Grid.Font
        Dim fontFromAppStyle As Font = Nothing
        If stateResolveData.HasFontData Then
            fontFromAppStyle = stateResolveData.CreateFont(font)

            If Not fontFromAppStyle Is Nothing Then
                font = fontFromAppStyle
            End If
        End If

        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(summaryValue.BorderStyleResolved)
        Dim summaryWidth As Integer = Size.Ceiling(DrawUtility.MeasureString(graphics, summaryValue.SummaryText, font, maxColWidth)).Width
        summaryWidth += 2 * borderThickness

        If fontFromAppStyle IsNot Nothing Then
            fontFromAppStyle.Dispose()
        End If

        DrawUtility.ReleaseCachedGraphics(graphics)

        Return summaryWidth
    End Function

    'NAS 7.1 - Support for Summary Display Area
    Friend Function CalculateMaxSummaryTextWidth(ByVal maxColWidth As Integer, _
                                                 ByVal row As UltraGridRow) As Integer
        ' Summary values in this column are fetched by an increasing position index until none is
        ' returned. An empty collection yields 0.
        Dim index As Integer = 0
        Dim maxSummarWidth As Integer = 0

        Dim sumVal As SummaryValue = row.ParentCollection.SummaryValues.GetSummaryValueFromPosition(SummaryPosition.UseSummaryPositionColumn, Me, index)
        While (sumVal IsNot Nothing)
            ' Only the widest summary counts, the same way cells are combined.
            maxSummarWidth = Math.Max(maxSummarWidth, Me.CalculateSummaryTextWidth(maxColWidth, sumVal))
            index += 1
            sumVal = row.ParentCollection.SummaryValues.GetSummaryValueFromPosition(SummaryPosition.UseSummaryPositionColumn, Me, index)
        End While

        Return maxSummarWidth
    End Function 'CalculateMaxSummaryTextWidth

    ''' <summary>
    ''' Returns the widest cell, including cell spacing and borders, capped at maxColWidth. A
    ''' negative nRows measures the rows currently visible in every row scroll region, while a
    ''' non-negative count walks the rows through a traversal callback. Graphics caching is opened
    ''' here, and the Finally block ends it and releases the Graphics even if measuring throws.
    ''' </summary>
    Friend Function CalculateMaxCellTextWidth( _
        ByVal maxColWidth As Integer, _
        ByVal rows As RowsCollection, _
        ByVal nRows As Integer _
        ) As Integer

        DrawUtility.BeginGraphicsCaching()

        Dim gr As Graphics = Nothing

        ' Calculate the width of the widest cell
        '
        Dim retValue As Integer = 0

        Try

            gr = Me.Layout.GetCachedGraphics()

            Dim font As Font = Me.Layout.Grid.Font
            Dim formatFlags As StringFormatFlags = 0
            ' A single-line column is measured with NoWrap, so long text widens the column instead
            ' of wrapping inside the limit.
            If Not Me.IsCellMultiLine Then
                formatFlags = formatFlags Or StringFormatFlags.NoWrap
            End If

            Dim stringFormat As New StringFormat(formatFlags)

            Dim cellSpacingX2 As Integer = (2 * Me._band.CellSpacingResolved)
            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleCellResolved)

            ' Spacing and borders are taken out of the limit before measuring and added back at
            ' the end. For example, maxColWidth 10000 with cell spacing 1 and border 1 gives 10000
            ' - 2 - 2 = 9996.
            Dim adjustedMaxColWidth As Integer = (maxColWidth - cellSpacingX2) - (2 * borderThickness)

            If nRows < 0 Then

                Dim i As Integer
                For i = 0 To Me.Layout.RowScrollRegions.Count - 1

                    Dim rowScrollRegion As RowScrollRegion = Me.Layout.RowScrollRegions(i)

                    Dim j As Integer
                    For j = 0 To rowScrollRegion.VisibleRows.Count - 1
                        ' Use RowScrollRegion.VisibleRows
                        '
                        Dim row As UltraGridRow = rowScrollRegion.VisibleRows(j).Row

                        ' Ignore summary rows.
                        '
                        If row.IsSummaryRow Then
                            ' Summary rows are skipped here because their values are measured
                            ' separately below.
                            Continue For
                        End If

                        retValue = Math.Max(retValue, Me.CalculateCellTextWidth(row, gr, stringFormat, adjustedMaxColWidth))

                        'NAS 7.1 - Support for Summary Display Area
                        If row Is row.ParentCollection.GetLastVisibleRow() Then
                            ' The summaries of a row collection are measured only when its last
                            ' visible row is reached, so each collection's summaries count once
                            ' per region.
                            retValue = Math.Max(retValue, Me.CalculateMaxSummaryTextWidth(adjustedMaxColWidth, row))
                        End If

                        ' and no point in checking any more rows because none of them
                        ' are going to give us a larger width because they are already
                        ' at the maximum possible width
                        '
                        If retValue > adjustedMaxColWidth Then
                            ' Clamping to the limit ends this region's rows early, but the
                            ' remaining regions are still visited and the value stays at the
                            ' limit.
                            retValue = adjustedMaxColWidth
                            Exit For
                        End If
                    Next j
                Next i

                ' Example: a widest cell of 120 with spacing 2 and border 1 gives Min(10000, 120 +
                ' 2 + 2) = 124.
                retValue = Math.Min(maxColWidth, retValue + cellSpacingX2 + 2 * borderThickness)

            Else
                ' The callback measures rows during traversal and keeps the running maximum in its
                ' width field. Traversal starts from the given rows or, when none are given, from
                ' the layout's root rows.
                Dim aw As New TraverseRowsCallback(Me, gr, stringFormat, nRows, adjustedMaxColWidth)
                If rows IsNot Nothing Then
                    rows.InternalTraverseRowsHelper(Me.Band, aw, True, True)
                Else
                    Me.Layout.Rows.InternalTraverseRowsHelper(Me.Band, aw, True, True)
                End If
                retValue = Math.Min(maxColWidth, aw.width + cellSpacingX2 + 2 * borderThickness)
            End If

            ' The StringFormat is disposed only when measuring finishes normally, unlike the
            ' Graphics, which is released in Finally.
            If (Not stringFormat Is Nothing) Then
                stringFormat.Dispose()
            End If

            stringFormat = Nothing

        Finally
            If Not gr Is Nothing Then
                Me.Layout.ReleaseCachedGraphics(gr)
            End If
            gr = Nothing
            DrawUtility.EndGraphicsCaching()
        End Try

        Return retValue

    End Function ' CalculateMaxCellTextWidth

    ''' <summary>
    ''' A compressed card-style row shows the value only while its card is expanded. For other rows,
    ''' any card style except VariableHeight always shows it. Under VariableHeight, add rows and
    ''' template rows always show, and any other row shows only a non-empty value: not null or
    ''' DBNull, non-blank text, or a nonzero number or char. For example, "  " and 0.0 are hidden
    ''' and "x" and 5 are shown.
    ''' </summary>
    Friend Function ShouldCellValueBeDisplayedInCard(ByVal row As UltraGridRow) As Boolean
        If (Not row Is Nothing) Then
            If row.IsCardStyleCompressed Then
                Return Not row.IsCardCompressed
            End If
        End If
        If (Me.Band.CardSettings.StyleResolved <> CardStyle.VariableHeight) Then
            Return True
        End If
        If (row Is Nothing) Then
            Return False
        End If
        ' Add rows keep every field visible, so a new record can be entered in fields that are
        ' still empty.
        If (row.IsAddRow OrElse row.IsAddRowFromTemplate OrElse row.IsTemplateAddRow) Then
            Return True
        End If
        Dim cellValue As Object = row.GetCellValue(Me)
        If ((cellValue Is Nothing) OrElse TypeOf cellValue Is DBNull) Then
            Return False
        End If
        If TypeOf cellValue Is String Then
            Return (CType(cellValue, String).Trim.Length > 0)
        End If
        If TypeOf cellValue Is Integer Then
            Return (CInt(cellValue) <> 0)
        End If
        If TypeOf cellValue Is UInteger Then
            Return (CUInt(cellValue) <> 0)
        End If
        If TypeOf cellValue Is Short Then
            Return (CShort(cellValue) <> 0)
        End If
        If TypeOf cellValue Is UShort Then
            Return (CUShort(cellValue) <> 0)
        End If
        If TypeOf cellValue Is Long Then
            Return (CLng(cellValue) <> 0)
        End If
        If TypeOf cellValue Is ULong Then
            Return (CULng(cellValue) <> 0)
        End If
        If TypeOf cellValue Is [Decimal] Then
            Return (CType(cellValue, [Decimal]) <> 0D)
        End If
        If TypeOf cellValue Is Single Then
            Return (CSng(cellValue) <> 0)
        End If
        If TypeOf cellValue Is Double Then
            Return (CDbl(cellValue) <> 0)
        End If
        If TypeOf cellValue Is Byte Then
            Return (CByte(cellValue) <> 0)
        End If
        If TypeOf cellValue Is SByte Then
            Return (CSByte(cellValue) <> 0)
        End If
        If TypeOf cellValue Is Char Then
            Return (CChar(cellValue) <> ChrW(0))
        End If
        ' Any other type counts as non-empty when its ToString is non-blank, and a ToString that
        ' throws hides the value.
        Try
            Return cellValue.ToString.Trim.Length > 0
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The editor's conversion comes first. If there is no editor or it returns Nothing, the
    ''' column's own formatting is tried, and a Nothing value ends up as NullTextResolved. For
    ''' example, an Integer cell with no editor is formatted with the column format, and a Nothing
    ''' cell shows the null text.
    ''' </summary>
    Friend Function GetCellText(ByVal row As UltraGridRow, ByVal cellVal As Object) As String
        Dim editorOwnerInfo As GridEmbeddableEditorOwnerInfoBase = row.GetEditorOwnerInfo(Me)

        Dim cellText As String = Nothing

        Dim editor As EmbeddableEditorBase = Me.GetEditor(row)

        If Not editor Is Nothing Then
            ' The value is first run through the editor's owner-to-editor data filter, so the text
            ' matches what the editor would show.
            Dim filteredValue As Object = editor.GetDataFilteredDestinationValue(cellVal, _
                                                                                 ConversionDirection.OwnerToEditor, _
                                                                                 editorOwnerInfo, _
                                                                                 row)
            cellText = editor.DataValueToText(filteredValue, editorOwnerInfo, row)
        End If

        If cellText Is Nothing Then
            cellText = If(cellVal IsNot Nothing, Me.FormatDisplayText(cellVal), Nothing)
        End If

        If cellText Is Nothing Then
            Return Me.NullTextResolved
        Else
            Return cellText
        End If

    End Function

    ''' <summary>
    ''' A null row gives an empty string. For a data row of a column with an active formula, the
    ''' calculated value replaces the stored one. When the calculation reported an error, its
    ''' returned object's ToString is shown, or the null text if that object is Nothing or DBNull.
    ''' </summary>
    Friend Function GetCellText(ByVal row As UltraGridRow) As String

        If row Is Nothing Then
            Return String.Empty
        End If

        Dim ownerInfo As GridEmbeddableEditorOwnerInfoBase = row.GetEditorOwnerInfo(Me)

        If Me.HasActiveFormula AndAlso row.IsDataRow Then
            Dim cell As UltraGridCell = row.Cells(Me)
            Dim hasException As Boolean

            Dim o As Object = RefUtils.GetFormulaCalcValue(cell.CalcReference, _
                                                           hasException, _
                                                           Me.FormatInfo)

            If Not hasException Then
                Return Me.GetCellText(row, o)
            ElseIf o IsNot Nothing AndAlso Not Object.ReferenceEquals(System.DBNull.Value, o) Then
                Return o.ToString()
            Else
                Return Me.NullTextResolved
            End If
        End If

        Dim value As Object = row.GetCellValue(Me)
        Return Me.GetCellText(row, value)

    End Function

    ''' <summary>
    ''' True when a format provider is set or the format string is non-empty. Either one means the
    ''' column asks for custom formatting.
    ''' </summary>
    Private ReadOnly Property IsDataFormattingStipulated() As Boolean
        Get
            Return (_formatInfo IsNot Nothing) OrElse _
                    ((_format IsNot Nothing) AndAlso (_format.Length > 0))
        End Get
    End Property


    ''' <summary>
    ''' Dispatches on the exact runtime type of the value, comparing Type objects, so only the
    ''' listed primitive and framework types get the column format and provider. Any other type, and
    ''' any formatting exception, falls through to a plain ToString so the cell still shows
    ''' something.
    ''' </summary>
    Private Function FormatDisplayText(ByVal dataValue As Object) As String
        Try
            If (_format Is Nothing OrElse _format.Length < 1) Then
                ' With no format string, values that are neither DateTime nor String go straight
                ' to ToString, and so does any non-DateTime value when no provider is set either.
                ' Only DateTimes, and Strings with a provider, continue to the type checks.
                If (_formatInfo Is Nothing) AndAlso Not Object.ReferenceEquals(dataValue.GetType(), _
                                                                              GetType(DateTime)) OrElse _
                   (Not Object.ReferenceEquals(dataValue.GetType(), GetType(DateTime)) AndAlso _
                   Not Object.ReferenceEquals(dataValue.GetType(), GetType(String))) Then
                    Return dataValue.ToString()
                End If
            End If

            ' string
            If (Object.ReferenceEquals(dataValue.GetType(), GetType(String))) Then
                If (Me._formatInfo IsNot Nothing) Then
                    ' For a String the provider has no effect on the characters, so the text comes
                    ' back as it was.
                    Return (CStr(dataValue)).ToString(Me._formatInfo)
                Else
                    Return (TryCast(dataValue, String))
                End If

                ' system.int32
            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Int32))) Then
                Return CInt(dataValue).ToString(Me._format, Me._formatInfo)


                ' system.datetime
            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(DateTime))) Then
                If (Me._format Is Nothing OrElse Me._format.Length < 1) Then
                    ' Use the DateTimeFormat.ShortDatePattern if no format is specified.
                    '
                    Dim info As CultureInfo = TryCast(Me._formatInfo, CultureInfo)
                    ' With no format string, a DateTime uses the short date pattern of the
                    ' provider's culture, or of the current culture when the provider is not a
                    ' CultureInfo.
                    If info Is Nothing Then
                        info = CultureInfo.CurrentCulture
                    End If
                    Return CDate(dataValue).ToString(info.DateTimeFormat.ShortDatePattern, _
                                                          Me._formatInfo)
                Else
                    Return CDate(dataValue).ToString(Me._format, Me._formatInfo)
                End If

                ' Support for the DayOfWeek type.
                '
            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(DayOfWeek))) Then
                Return CType(dataValue, DayOfWeek).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(UInt32))) Then
                Return CUInt(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Int64))) Then
                Return CLng(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(UInt64))) Then
                Return CULng(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Int16))) Then
                Return CShort(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(UInt16))) Then
                Return CUShort(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Double))) Then
                Return CDbl(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Single))) Then
                Return CSng(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Decimal))) Then
                Return CType(dataValue, [Decimal]).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Byte))) Then
                Return CByte(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(SByte))) Then
                Return CSByte(dataValue).ToString(Me._format, Me._formatInfo)

            ElseIf (Object.ReferenceEquals(dataValue.GetType(), GetType(Guid))) Then
                Return CType(dataValue, Guid).ToString(Me._format, Me._formatInfo)

            ElseIf GetType(Color) Is dataValue.GetType() Then
                ' Color takes no format, so only its default ToString is used.
                Return CType(dataValue, Color).ToString()

            ElseIf GetType(Boolean) Is dataValue.GetType() Then
                ' Boolean is formatted only with the provider, and the format string is ignored.
                Return DirectCast(dataValue, Boolean).ToString(_formatInfo)

            End If
        Catch
        End Try

        ' Returning String.Empty on exception results in the cell looking blank
        ' but we want it to display the error text in the cell.
        ' 
        Return dataValue.ToString()
    End Function

    ''' <summary>
    ''' Right alignment is chosen only when the column has no value list and its DataType exactly
    ''' matches one of the listed numeric types. Everything else aligns left. For example, an Int32
    ''' column with a value list aligns left, because the value list's text is shown.
    ''' </summary>
    Friend Function GetDefaultHorizontalTextAlignment(ByVal row As UltraGridRow) As HAlign
        ' Default numeric columns horizontal alignment to the right.
        ' 
        Dim valueList As IValueList = Me.GetValueList(row)
        If valueList Is Nothing Then
            If GetType(Decimal) Is Me.DataType OrElse GetType(Double) Is Me.DataType _
                OrElse GetType(Int16) Is Me.DataType OrElse GetType(Int32) Is Me.DataType _
                OrElse GetType(Int64) Is Me.DataType OrElse GetType(Single) Is Me.DataType _
                OrElse GetType(Single) Is Me.DataType OrElse GetType(SByte) Is Me.DataType Then

                Return HAlign.Right
            End If
        End If

        Return HAlign.Left
    End Function

    ''' <summary>
    ''' Space is reserved only for EditButton-style cells. It is always reserved when the button
    ''' element is being created. Otherwise it is reserved when the effective alignment is Center or
    ''' Right, or when the cell is multi-line, since the text could then run into the button area.
    ''' </summary>
    Friend Function ShouldBtnElementSpaceBeReserved(ByVal row As UltraGridRow, ByRef appResolved As AppearanceData, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
        If Not Me.IsColumnStyleEditButton(row) Then
            Return False
        End If

        If Me.ShouldBtnElementBeCreated(row, rowScrollRegion, colScrollRegion) Then
            Return True
        End If

        ' Var to determine what the actual row text horiz alignment 
        ' will be
        Dim useHAlign As HAlign = appResolved.TextHAlign

        ' A Default alignment is swapped for the data-type default, so a numeric column with no
        ' explicit alignment counts as Right and reserves space.
        If HAlign.Default = useHAlign Then

            ' If if was the default then use the default logic to
            ' set useHAlign (because we have to account for datatype
            ' and things like that
            useHAlign = Me.GetDefaultHorizontalTextAlignment(row)
        End If

        ' if the align setting is center or right
        ' ( these settings may cause the computed text rect
        'to be in the area where the btn element resides)
        'then we need to insert the button element
        Select Case (useHAlign)
            Case HAlign.Center, _
            HAlign.Right
                Return True
            Case Else
                Return Me.IsCellMultiLine

        End Select

    End Function

    ' This had to be refactored from CellUIElement.ShouldBtnElementSpaceBeReserved
    '
    Friend Function IsCursorOverCell(ByVal row As UltraGridRow) As Boolean
        ' Passing Nothing makes the full overload use the layout's active row and column scroll
        ' regions.
        Return Me.IsCursorOverCell(row, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Converts the screen cursor position to grid client coordinates and hit-tests the layout's UI
    ''' element. It then climbs to the enclosing cell element and requires that cell to belong to
    ''' this column and this row and to contain the point in its clip rectangle. The cell must also
    ''' sit in the intersection element of the given row and column scroll regions, because the same
    ''' cell can appear in several regions.
    ''' </summary>
    Friend Function IsCursorOverCell(ByVal row As UltraGridRow, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
        Dim p As Point = Cursor.Position
        p = Me.Layout.Grid.PointToClient(p)
        rowScrollRegion = If(rowScrollRegion Is Nothing, Me.Layout.ActiveRowScrollRegion, rowScrollRegion)
        colScrollRegion = If(colScrollRegion Is Nothing, Me.Layout.ActiveColScrollRegion, colScrollRegion)

        ' Get the mouse position and determine
        ' if we are over a cell so the button
        ' element won't be created if the mouse is not near
        Dim layoutUI As UIElement = Me.Layout.GetUIElement(False, False)

        If layoutUI IsNot Nothing Then
            ' get the control relative mouse position
            Dim elem As UIElement = layoutUI.ElementFromPoint(p)

            ' The hit element is often a child such as text or an image, so the search climbs to
            ' the enclosing cell element.
            If elem IsNot Nothing AndAlso Not TypeOf elem Is CellUIElementBase Then
                elem = elem.GetAncestor(GetType(CellUIElementBase))
            End If

            Dim cellUI As CellUIElementBase = TryCast(elem, CellUIElementBase)

            ' if the mouse not over our cell then bail
            If (Not cellUI Is Nothing AndAlso Me Is cellUI.Column AndAlso row Is cellUI.Row AndAlso cellUI.ClipRect.Contains(p)) Then

                ' make sure we are working in the correct col and row region
                Dim rcrIntersectUIElement As RowColRegionIntersectionUIElement = _
                    CType(cellUI.GetAncestor( _
                    GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)


                ' Without a matching region intersection, the same cell shown in another region
                ' would count as under the cursor.
                If (Not rcrIntersectUIElement Is Nothing AndAlso _
                    colScrollRegion Is rcrIntersectUIElement.ColScrollRegion AndAlso _
                    rowScrollRegion Is rcrIntersectUIElement.RowScrollRegion) Then

                    Return True

                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Only Button and EditButton styles ever get a button. The active cell gets one whenever the
    ''' passed regions are the active ones. Otherwise ButtonDisplayStyle decides, and any style not
    ''' handled in the Select leaves the result False.
    ''' </summary>
    Friend Function ShouldBtnElementBeCreated(ByVal row As UltraGridRow, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
        Dim createIt As Boolean
        Dim btnDisplayStyle As ButtonDisplayStyle

        If Not Me.IsColumnStyleButton(row) AndAlso Not Me.IsColumnStyleEditButton(row) Then
            Return False
        End If

        ' Active-cell and active-row checks apply only when drawing in the active row and column
        ' regions, so other regions showing the same row do not show the button.
        Dim isPassRegions As Boolean = rowScrollRegion Is Me.Layout.ActiveRowScrollRegion AndAlso colScrollRegion Is Me.Layout.GetActiveColScrollRegion(False)

        If isPassRegions AndAlso row.Cells.HasCell(Me) AndAlso Object.ReferenceEquals(row.Cells(Me), Me.Layout.ActiveCell) Then
            ' Active Cells should always get a dropdown button displayed
            Return True
        End If

        createIt = False

        btnDisplayStyle = Me.ButtonDisplayStyle

        Select Case (btnDisplayStyle)

            Case Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
                ' Hovering shows the button only when the cell's activation is not Disabled.
                If Me.IsCursorOverCell(row, rowScrollRegion, colScrollRegion) Then
                    If (Activation.Disabled <> row.GetCellActivationResolved(Me)) Then
                        createIt = True
                    End If
                End If

            Case Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
                createIt = True

            Case Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnRowActivate
                ' We need to account for activation here as well.
                ' 
                If isPassRegions AndAlso row Is Me.Layout.ActiveRow Then
                    If Activation.Disabled <> row.GetCellActivationResolved(Me) Then
                        createIt = True
                    End If
                End If

        End Select

        Return createIt
    End Function

    ''' <summary>
    ''' For rows other than filter rows, an editor that cannot edit the owner's data type blocks
    ''' editing. Activation is then taken from the existing cell, or from the row when no cell
    ''' object exists yet, and Disabled or NoEdit blocks editing.
    ''' </summary>
    Friend Function CanCellEnterEditMode(ByVal row As UltraGridRow) As Boolean
        If (Not row.IsFilterRow) Then
            Dim editor As EmbeddableEditorBase = Me.GetEditor(row)
            Dim dataType As Type = EditorOwnerInfo.GetDataType(row)
            If ((Not editor Is Nothing) AndAlso Not editor.CanEditType(dataType)) Then
                Return False
            End If
        End If
        Dim cell As UltraGridCell = If(row.HasCell(Me), row.Cells(Me), Nothing)
        Dim cellActivation As Activation = If(Not cell Is Nothing, cell.ActivationResolved, row.GetResolvedCellActivation(Me))
        If ((Activation.Disabled = cellActivation) OrElse (Activation.NoEdit = cellActivation)) Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' A formula column is never modifiable. An existing cell object decides for itself. Otherwise
    ''' activation must be exactly AllowEdit, and a read-only column is still modifiable on an add
    ''' row.
    ''' </summary>
    Friend Function CanBeModified(ByVal row As UltraGridRow) As Boolean
        If (Me.HasActiveFormula) Then
            Return False
        End If
        If (row.HasCell(Me)) Then
            Return row.Cells(Me).CanBeModified
        End If
        If (row.GetResolvedCellActivation(Me) <> Activation.AllowEdit) Then
            Return False
        End If
        Return (Not Me.IsReadOnly OrElse row.IsAddRow)
    End Function

    ''' <summary>
    ''' Hidden columns report 0. The stored origin is relative, so the band's origin is added unless
    ''' the header belongs to an exclusive column scroll region. For example, relative 50 and band
    ''' origin 20 give 70.
    ''' </summary>
    Friend ReadOnly Property OverallOrigin() As Integer
        Get
            If (Me.Hidden) Then
                Return 0
            End If
            Dim origin As Integer = Me._relativeOrigin
            If (Me.Header.ExclusiveColScrollRegion Is Nothing) Then
                origin = (origin + Me._band.GetOrigin())
            End If
            Return origin
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim builder As New StringBuilder
        ' A missing or empty key falls back to the index, for example "Column#3 [hidden]" for a
        ' hidden fourth column with no key.
        If ((Me.Key Is Nothing) OrElse (0 = Me.Key.Length)) Then
            builder.Append("Column#")
            builder.Append(Me.Index.ToString)
        Else
            builder.Append(Me.Key)
        End If
        If Me.Header.Hidden Then
            builder.Append(" [hidden]")
        End If
        Return builder.ToString
    End Function


    ''' <summary>
    ''' Holds a sort indicator separately from the header's own SortIndicator, and this property
    ''' only stores and returns it.
    ''' </summary>
    Friend Property TempSortIndicator() As Infragistics.Win.UltraWinGrid.SortIndicator
        Get
            Return Me._tempSortIndicator
        End Get
        Set(ByVal Value As Infragistics.Win.UltraWinGrid.SortIndicator)
            Me._tempSortIndicator = Value
        End Set
    End Property

    ' This method will set the sort indicator based on resolved settings
    '
    Friend Function ClickSortIndicator() As Boolean

        ' first check to see if this is groupby column
        ' just click the button
        '
        If (Me._sortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None) AndAlso _
            Me.IsGroupByColumn Then

            ' A group-by column that already has a sort indicator toggles through the group-by
            ' button instead of the normal sort path, and the click counts as handled.
            Me.ClickGroupByButton()
            Return True
        End If

        ' Stays True except in SortMulti mode with Shift held, and it is passed to the band to
        ' choose between adding to the sort or replacing it.
        Dim addMultiSortClause As Boolean = True


        ' Make sure that we are allowed to sort via the HeaderClickActionResolved
        ' property
        '
        Select Case (Me._band.HeaderClickActionResolved)

            ' If we are in SortMulti mode then don't add a multi sort clause
            ' when the shift key is pressed
            '
            Case HeaderClickAction.SortMulti

                If (Keys.Shift And System.Windows.Forms.Control.ModifierKeys) <> 0 Then
                    addMultiSortClause = False
                End If

                ' A Disabled indicator consumes the click (True) but leaves the sort unchanged.
                ' Header click actions other than the two sort modes return False so the caller
                ' can handle the click another way.
                If (Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Me.Header.SortIndicator) Then
                    Return True
                End If

            Case HeaderClickAction.SortSingle

                If (Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Me.Header.SortIndicator) Then
                    Return True
                End If

            Case Else
                Return False

        End Select

        ' set the new sort indicator based on the current one
        '
        Dim newSortIndicator As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None

        ' Cycles None to Ascending to Descending. From Descending it returns to None only at
        ' design time, and at run time it goes back to Ascending, so a user cannot clear the sort
        ' by clicking.
        Select Case (Me._header.SortIndicator)
            Case Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
                newSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending

            Case Infragistics.Win.UltraWinGrid.SortIndicator.None
                newSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending

            Case Infragistics.Win.UltraWinGrid.SortIndicator.Descending
                If Me.Layout.Grid.DesignMode Then
                    newSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
                Else
                    newSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
                End If

        End Select


        ' The band applies the new indicator and the multi-sort choice. The method reports True
        ' once a sort request has been made.
        Me._band.SetSortedColumn(Me, newSortIndicator, addMultiSortClause)

        Return True

    End Function ' ClickSortIndicator

End Class
