' Computes the average of a column's values for a grid summary as a Decimal sum divided by an item
' count. BeginCustomSummary clears sum and numberOfItems, AggregateCustomSummary adds one row at a
' time, and EndCustomSummary divides. Both fields carry state between those calls, so two
' summaries interleaved on one instance would mix their totals.
#Region "Using statements"

#End Region

Friend Class AverageSummaryCalculator
    Implements ICustomSummaryCalculator
#Region "Private Variables"

    Private sum As New Decimal(0)
    Private numberOfItems As Int32 = 0

#End Region

#Region "Constructor"
    Friend Sub New()
    End Sub
#End Region

#Region "Public Methods"

    Public Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
        'reset the variables
        sum = New Decimal(0)
        numberOfItems = 0
    End Sub

    Public Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
        ' Rows from a band other than the source column's band are left out of both the sum and
        ' the count.
        If row Is Nothing OrElse summarySettings Is Nothing OrElse summarySettings.SourceColumn Is Nothing OrElse row.Band IsNot summarySettings.SourceColumn.Band Then
            Return
        End If

        Dim rowCellValue As Object = row.GetCellValue(summarySettings.SourceColumn)

        ' With IgnoreNulls off, a null adds to the count but not to the sum, which pulls the
        ' average down: values 4, null and 8 give 12 / 3 = 4 rather than 6.
        If rowCellValue Is Nothing OrElse TypeOf rowCellValue Is System.DBNull Then  'we are skipping the item
            If Not summarySettings.IgnoreNulls Then
                numberOfItems += 1 ' add one to the number of items so that the average is calculated correctly
            End If
        Else
            ' If conversion fails, the value keeps its original type, fails the Decimal test below
            ' and is left out of both sum and count.
            Try
                rowCellValue = System.Convert.ToDecimal(rowCellValue, summarySettings.SourceColumn.FormatInfo)
            Catch
            End Try

            If TypeOf rowCellValue Is Decimal Then
                sum += DirectCast(rowCellValue, Decimal)
                numberOfItems += 1
            End If

        End If
    End Sub

    Public Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
        ' When no items were counted, zero is returned instead of dividing by zero.
        If numberOfItems <= 0 Then
            Return New Decimal(0)
        Else
            Dim returnVal As Decimal = sum / numberOfItems
            Return returnVal
        End If

    End Function 'EndCustomSummary

#End Region
End Class
