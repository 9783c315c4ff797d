' Totals a column's values as a Decimal for a grid summary. BeginCustomSummary resets sum to zero,
' AggregateCustomSummary adds each row's converted value, and EndCustomSummary returns the running
' total kept in sum between those calls.
#Region "Using statements"

#End Region

Friend Class SumSummaryCalculator
    Implements ICustomSummaryCalculator
#Region "Private Variables"

    Private sum As New Decimal(0)

#End Region

#Region "Constructor"
    Friend Sub New()
    End Sub
#End Region

#Region "Public Methods"

    Public Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
        'reset the sum
        sum = New Decimal(0)
    End Sub

    Public Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
        If row Is Nothing OrElse summarySettings Is Nothing OrElse summarySettings.SourceColumn Is Nothing OrElse summarySettings.SourceColumn.Band IsNot row.Band Then
            Return
        End If
        Dim rowCellValue As Object = Nothing
        rowCellValue = row.GetCellValue(summarySettings.SourceColumn)
        ' Null and DBNull cells are skipped whatever IgnoreNulls says.
        If TypeOf rowCellValue Is DBNull OrElse rowCellValue Is Nothing Then
            Return
        End If

        ' Conversion uses the column's FormatInfo. A value that fails to convert keeps its type
        ' and is skipped: cells 2, "x" and 3.5 total 5.5.
        Try
            rowCellValue = System.Convert.ToDecimal(rowCellValue, summarySettings.SourceColumn.FormatInfo)
        Catch
        End Try

        If TypeOf rowCellValue Is Decimal Then
            sum += DirectCast(rowCellValue, Decimal)
        End If
    End Sub

    ''' <summary>
    ''' With no convertible rows, the result is zero, not Nothing.
    ''' </summary>
    Public Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
        Return sum
    End Function

#End Region
End Class
