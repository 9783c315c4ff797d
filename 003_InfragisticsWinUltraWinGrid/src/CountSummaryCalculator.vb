' Counts the rows of the source column's band for a grid summary. The count field is reset in
' BeginCustomSummary, raised in AggregateCustomSummary and returned as a boxed Int32 by
' EndCustomSummary.
#Region "Using statements"

Imports Infragistics.Win.UltraWinGrid.Design

#End Region

Friend Class CountSummaryCalculator
    Implements ICustomSummaryCalculator

#Region "Private Variables"

    Private count As Int32 = 0

#End Region

#Region "Constructor"

    Friend Sub New()
    End Sub

#End Region

#Region "Public Methods"

    Public Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
        count = 0
    End Sub

    Public Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
        If row Is Nothing OrElse summarySettings Is Nothing OrElse summarySettings.SourceColumn Is Nothing OrElse summarySettings.SourceColumn.Band IsNot row.Band Then
            Return
        End If

        ' The cell is read only when IgnoreNulls is set. Otherwise every row of the band is
        ' counted, including rows whose cell is null or DBNull.
        If summarySettings.IgnoreNulls Then
            Dim rowCellValue As Object = Nothing
            rowCellValue = row.GetCellValue(summarySettings.SourceColumn)

            If rowCellValue Is Nothing OrElse TypeOf rowCellValue Is DBNull Then
                Return
            End If
        End If

        ' Example: with IgnoreNulls set, cells 5, DBNull and 7 give a count of 2; with it off,
        ' they give 3.
        count += 1
    End Sub

    Public Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
        Return count
    End Function

#End Region

End Class
