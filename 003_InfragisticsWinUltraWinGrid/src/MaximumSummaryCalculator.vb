#Region "Using statements"

#End Region

''' <summary>
''' Tracks the largest value. Unlike Minimum, a null never replaces a non-null max.
''' </summary>
Friend Class MaximumSummaryCalculator
    Implements ICustomSummaryCalculator
#Region "Private Variables"

    Private max As Object = Nothing

#End Region

#Region "Constructor"
    Friend Sub New()
    End Sub
#End Region

#Region "Public Methods"

    Public Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
        max = Nothing
    End Sub

    Public Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
        If row Is Nothing OrElse summarySettings Is Nothing OrElse summarySettings.SourceColumn Is Nothing OrElse summarySettings.SourceColumn.Band IsNot row.Band Then
            Return
        End If

        Dim rowCellValue As Object = row.GetCellValue(summarySettings.SourceColumn)

        If rowCellValue Is Nothing OrElse TypeOf rowCellValue Is System.DBNull Then
            If max IsNot Nothing AndAlso Not TypeOf max Is System.DBNull Then Return
        Else
            ' Conversion to the column's DataType works as in Minimum; a failed conversion
            ' falls to the string comparison.
            If Not rowCellValue.GetType() Is summarySettings.SourceColumn.DataType Then
                Try
                    rowCellValue = System.Convert.ChangeType(rowCellValue, summarySettings.SourceColumn.DataType, summarySettings.SourceColumn.FormatInfo)
                Catch
                End Try
            End If
        End If

        'Catch the first time when Max variable has not been initialized
        If max Is Nothing OrElse TypeOf max Is System.DBNull Then
            max = rowCellValue
            Return
        End If


        'At this point we should check if the rowCellValue is greaterThan the max value.
        'If so, set max = to that rowCellValue
        'If the values can not be compared directly, compare their string representations
        If TypeOf rowCellValue Is IComparable AndAlso rowCellValue.GetType() Is max.GetType() Then
            If DirectCast(rowCellValue, IComparable).CompareTo(max) > 0 Then
                max = rowCellValue
            End If
        Else
            Dim maxStr As String = max.ToString()
            Dim rowCellValueString As String = rowCellValue.ToString()
            'if the rowCellValue is greater than alphancumerically
            If [String].Compare(rowCellValueString, maxStr, False, System.Globalization.CultureInfo.CurrentCulture) > 0 Then
                'max alphanumerically has replaced with this new max value
                max = rowCellValue
            End If
        End If
    End Sub

    Public Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
        Return max
    End Function

#End Region
End Class
