#Region "Imports"
Imports CalcReference = Infragistics.Win.CalcEngine
#End Region ' Imports

' Helpers of the grid's calc references: finding bands, columns, summaries and rows by the
' names and indexes a formula uses, and getting the references that stand for them.
'
Friend NotInheritable Class RefUtils

    Private Sub New()
    End Sub

#Region "Formulas"

    Friend Shared Sub AddFormulaHelper(ByVal manager As CalcReference.IUltraCalcManager, ByVal formula As CalcReference.IUltraCalcFormula)
        manager.AddFormula(formula)
    End Sub

    Friend Shared Sub RemoveFormulaHelper(ByVal manager As CalcReference.IUltraCalcManager, ByVal formula As CalcReference.IUltraCalcFormula)
        manager.RemoveFormula(formula)
    End Sub

    ' The reference an unanchored (relative) reference wraps; any other reference itself.
    Friend Shared Function GetUnderlyingReference(ByVal reference As CalcReference.IUltraCalcReference) As CalcReference.IUltraCalcReference
        While TypeOf reference Is CalcReference.RefUnAnchored
            reference = DirectCast(reference, CalcReference.RefUnAnchored).WrappedReference
        End While
        Return reference
    End Function

    Friend Shared Function GetCalcValue(ByVal value As Object, ByVal reference As CalcReference.IUltraCalcReference) As CalcReference.UltraCalcValue
        Return New CalcReference.UltraCalcValue(value)
    End Function

    ' The value a formula calculated for a reference; hasException tells that it is an error.
    Friend Shared Function GetFormulaCalcValue(ByVal reference As CalcReference.IUltraCalcReference, ByRef hasException As Boolean, ByVal formatInfo As IFormatProvider) As Object
        hasException = False
        If reference Is Nothing Then
            Return Nothing
        End If

        Dim calcValue As CalcReference.UltraCalcValue = reference.Value
        If calcValue Is Nothing Then
            Return Nothing
        End If

        hasException = calcValue.IsError
        Return calcValue.Value
    End Function

#End Region ' Formulas

#Region "Bands, columns and summaries"

    Private Shared Function NameMatches(ByVal referenceName As String, ByVal name As String) As Boolean
        Return referenceName IsNot Nothing AndAlso String.Compare(referenceName, name, StringComparison.OrdinalIgnoreCase) = 0
    End Function

    ' The band of the layout named so whose parent is parentBand (a root band when Nothing).
    Friend Shared Function GetBand(ByVal layout As UltraGridLayout, ByVal parentBand As UltraGridBand, ByVal name As String) As UltraGridBand
        For i As Integer = 0 To layout.Bands.Count - 1
            Dim band As UltraGridBand = layout.Bands(i)
            If band.ParentBand Is parentBand AndAlso NameMatches(band.CalcReferenceName, name) Then
                Return band
            End If
        Next
        Return Nothing
    End Function

    ' The column of the band named so; Nothing, or an exception when throwIfNotFound, when
    ' the band has none.
    Friend Shared Function GetColumn(ByVal band As UltraGridBand, ByVal name As String, ByVal throwIfNotFound As Boolean) As UltraGridColumn
        If band IsNot Nothing Then
            For i As Integer = 0 To band.Columns.Count - 1
                Dim column As UltraGridColumn = band.Columns(i)
                If NameMatches(column.FormulaHolder.ReferenceName, name) Then
                    Return column
                End If
            Next
        End If

        If throwIfNotFound Then
            Throw New CalcReference.UltraCalcException(SR.GetString("LER_Calc_ReferenceNotFound", name))
        End If
        Return Nothing
    End Function

    Friend Shared Function GetColumnReference(ByVal column As UltraGridColumn) As ColumnReference
        Return column.CalcReference
    End Function

    ' What a name that is no column of the band stands for: a reference error.
    Friend Shared Function CreateMissingColumnReference(ByVal band As UltraGridBand, ByVal name As String) As CalcReference.IUltraCalcReference
        Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_ReferenceNotFound", name))
    End Function

    Friend Shared Function GetSummarySettings(ByVal band As UltraGridBand, ByVal name As String) As SummarySettings
        For Each summary As SummarySettings In band.Summaries
            If NameMatches(summary.Key, name) Then
                Return summary
            End If
        Next
        Return Nothing
    End Function

    Friend Shared Function GetSummarySettingsReference(ByVal summary As SummarySettings) As SummarySettingsReference
        Return summary.CalcReference
    End Function

    Friend Shared Function GetSummarySettingsReference(ByVal band As UltraGridBand, ByVal name As String) As CalcReference.IUltraCalcReference
        Dim summary As SummarySettings = GetSummarySettings(band, name)
        If summary Is Nothing Then
            Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_ReferenceNotFound", name))
        End If
        Return summary.CalcReference
    End Function

#End Region ' Bands, columns and summaries

#Region "Rows collections"

    Friend Shared Function GetRowsReference(ByVal rows As RowsCollection) As RowsCollectionReference
        Return rows.CalcReference
    End Function

    ' The band's reference nested in the rows' scope.
    Friend Shared Function GetNestedBandReference(ByVal rows As RowsCollection, ByVal band As UltraGridBand) As CalcReference.IUltraCalcReference
        Return New NestedBandReference(rows, band)
    End Function

    Friend Shared Function GetNestedBandReference(ByVal rows As RowsCollection, ByVal name As String) As CalcReference.IUltraCalcReference
        Dim band As UltraGridBand = GetBand(rows.Layout, rows.Band, name)
        If band Is Nothing Then
            Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_ReferenceNotFound", name))
        End If
        Return GetNestedBandReference(rows, band)
    End Function

    ' The column's reference nested in the rows' scope (its cells in those rows).
    Friend Shared Function GetNestedColumnReference(ByVal rows As RowsCollection, ByVal column As UltraGridColumn) As CalcReference.IUltraCalcReference
        Return New NestedColumnReference(rows, column, False)
    End Function

    Friend Shared Function GetNestedColumnReference(ByVal rows As RowsCollection, ByVal name As String) As CalcReference.IUltraCalcReference
        Dim column As UltraGridColumn = GetColumn(rows.Band, name, False)
        If column Is Nothing Then
            Return CreateMissingColumnReference(rows.Band, name)
        End If
        Return GetNestedColumnReference(rows, column)
    End Function

    Friend Shared Function GetNestedSummarySettingsReference(ByVal rows As RowsCollection, ByVal summaryReference As SummarySettingsReference) As CalcReference.IUltraCalcReference
        Return New NestedSummarySettingsReference(rows, summaryReference)
    End Function

    ' The reference of the summary's value over the rows.
    Friend Shared Function GetSummaryValueReference(ByVal rows As RowsCollection, ByVal summary As SummarySettings) As CalcReference.IUltraCalcReference
        Dim summaryValue As SummaryValue = rows.SummaryValues.GetSummaryValueFor(summary)
        If summaryValue Is Nothing Then
            Return New CalcReference.UltraCalcReferenceError(summary.Key, SR.GetString("LER_Calc_ReferenceNotFound", summary.Key))
        End If
        Return New SummaryValueReference(summaryValue)
    End Function

    Friend Shared Function GetSummaryValueReference(ByVal rows As RowsCollection, ByVal name As String) As CalcReference.IUltraCalcReference
        Dim summary As SummarySettings = GetSummarySettings(rows.Band, name)
        If summary Is Nothing Then
            Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_ReferenceNotFound", name))
        End If
        Return GetSummaryValueReference(rows, summary)
    End Function

    ' The reference's tuples, band by band, for the row iterator to walk.
    Friend Shared Function InsertGroupByColumnTuples(ByVal layout As UltraGridLayout, ByVal rp As CalcReference.RefParser, ByVal stopBand As UltraGridBand) As ArrayList
        Dim tuples As New ArrayList()
        If rp IsNot Nothing Then
            For Each tuple As CalcReference.RefTuple In rp
                tuples.Add(tuple)
            Next
        End If
        Return tuples
    End Function

#End Region ' Rows collections

#Region "Rows and cells"

    ' The index of the row that a formula uses: its visible index, list index or index in
    ' its rows collection.
    Friend Shared Function GetRowCalcIndex(ByVal row As UltraGridRow) As Integer
        Return GetRowCalcIndex(row, row.Band.FormulaRowIndexSourceResolved)
    End Function

    Friend Shared Function GetRowCalcIndex(ByVal row As UltraGridRow, ByVal indexSource As FormulaRowIndexSource) As Integer
        Select Case indexSource
            Case FormulaRowIndexSource.ListIndex
                Return row.ListIndex
            Case FormulaRowIndexSource.RowIndex
                Return row.Index
            Case Else
                Return row.VisibleIndex
        End Select
    End Function

    ' The row of the rows collection whose calc index is the given one.
    Friend Shared Function GetRow(ByVal rows As RowsCollection, ByVal index As Integer) As UltraGridRow
        Return GetRow(rows, index, rows.Band.FormulaRowIndexSourceResolved)
    End Function

    Friend Shared Function GetRow(ByVal rows As RowsCollection, ByVal index As Integer, ByVal indexSource As FormulaRowIndexSource) As UltraGridRow
        If index < 0 Then
            Return Nothing
        End If

        If FormulaRowIndexSource.RowIndex = indexSource Then
            Return If(index < rows.Count, rows(index), Nothing)
        End If

        For i As Integer = 0 To rows.Count - 1
            If GetRowCalcIndex(rows(i), indexSource) = index Then
                Return rows(i)
            End If
        Next
        Return Nothing
    End Function

    Friend Shared Function GetRowReference(ByVal row As UltraGridRow) As CalcReference.IUltraCalcReference
        Return row.CalcReference
    End Function

    Friend Shared Function GetRowReference(ByVal rows As RowsCollection, ByVal index As Integer, ByVal name As String) As CalcReference.IUltraCalcReference
        Dim row As UltraGridRow = GetRow(rows, index)
        If row Is Nothing Then
            Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_RowIndexInvalid", index))
        End If
        Return row.CalcReference
    End Function

    ' The row relativeIndex rows away from the given one in its rows collection.
    Friend Shared Function GetRowRelativeReference(ByVal row As UltraGridRow, ByVal relativeIndex As Integer, ByVal name As String) As CalcReference.IUltraCalcReference
        Return GetRowReference(row.ParentCollection, GetRowCalcIndex(row) + relativeIndex, name)
    End Function

    ' The first row of the rows whose cells match the name/value pairs of scopeId.
    Friend Shared Function FindRowReference(ByVal rows As RowsCollection, ByVal band As UltraGridBand, ByVal scopeId As String, ByVal name As String) As CalcReference.IUltraCalcReference
        Dim errorText As String = Nothing
        Dim pairs As CalcReference.RefParser.NameValuePair() = CalcReference.RefParser.ParseNameValuePairs(scopeId, errorText)
        If errorText Is Nothing Then
            For i As Integer = 0 To rows.Count - 1
                If DoesRowMatchCriteria(rows(i), pairs) Then
                    Return rows(i).CalcReference
                End If
            Next
        End If
        Return New CalcReference.UltraCalcReferenceError(name, SR.GetString("LER_Calc_ReferenceNotFound", scopeId))
    End Function

    ' The group-by row at the index of the rows collection.
    Friend Shared Function FindGroupByRow(ByVal rows As RowsCollection, ByVal index As Integer) As UltraGridRow
        If index < 0 OrElse index >= rows.Count OrElse Not rows(index).IsGroupByRow Then
            Return Nothing
        End If
        Return rows(index)
    End Function

    ' True when each name names a column of the row's band (for a group-by row: its
    ' group-by column) whose text in the row is the value.
    Friend Shared Function DoesRowMatchCriteria(ByVal row As UltraGridRow, ByVal nameValuePairs As CalcReference.RefParser.NameValuePair()) As Boolean
        For Each pair As CalcReference.RefParser.NameValuePair In nameValuePairs
            Dim text As String
            If row.IsGroupByRow Then
                Dim groupByRow As UltraGridGroupByRow = DirectCast(row, UltraGridGroupByRow)
                If Not NameMatches(groupByRow.Column.FormulaHolder.ReferenceName, pair.Name) Then
                    Return False
                End If
                text = If(groupByRow.Value Is Nothing, String.Empty, groupByRow.Value.ToString())
            Else
                Dim column As UltraGridColumn = GetColumn(row.Band, pair.Name, False)
                If column Is Nothing Then
                    Return False
                End If
                text = column.GetCellText(row)
            End If

            If String.Compare(text, pair.Value, StringComparison.CurrentCultureIgnoreCase) <> 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Friend Shared Function GetCellReference(ByVal cell As UltraGridCell) As CalcReference.IUltraCalcReference
        Return cell.CalcReference
    End Function

    Friend Shared Function GetCellReference(ByVal row As UltraGridRow, ByVal column As UltraGridColumn) As CalcReference.IUltraCalcReference
        Return row.Cells(column).CalcReference
    End Function

#End Region ' Rows and cells

End Class
