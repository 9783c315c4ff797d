#Region "Using statements"

#End Region

''' <summary>
''' Tracks the smallest value. It compares values directly when their types match and otherwise
''' compares their current-culture strings.
''' </summary>
Friend Class MinimumSummaryCalculator
    Implements ICustomSummaryCalculator
#Region "Private Variables"

    Private min As Object = Nothing
    Private firstTime As Boolean = True

#End Region

#Region "Constructor"
    Friend Sub New()
    End Sub
#End Region

#Region "Public Methods"
    Public Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
        min = Nothing
        firstTime = True
    End Sub

    Public Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
        If row Is Nothing OrElse summarySettings Is Nothing OrElse summarySettings.SourceColumn Is Nothing OrElse summarySettings.SourceColumn.Band IsNot row.Band Then
            Return
        End If

        Dim rowCellValue As Object = row.GetCellValue(summarySettings.SourceColumn)

        ' If we should ignore nulls and the value is null/DBNull or an empty string then just return
        If (rowCellValue Is Nothing OrElse TypeOf rowCellValue Is DBNull OrElse TypeOf rowCellValue Is [String] AndAlso DirectCast(rowCellValue, [String]).Length <= 0) AndAlso summarySettings.IgnoreNulls Then
            Return
        End If

        ' Converting to the column's DataType lets the value match min's type for a direct
        ' comparison. If conversion fails, the original value is kept and the string
        ' comparison is used.
        If rowCellValue IsNot Nothing AndAlso Not TypeOf rowCellValue Is DBNull AndAlso Not rowCellValue.GetType() Is summarySettings.SourceColumn.DataType Then
            Try
                rowCellValue = System.Convert.ChangeType(rowCellValue, summarySettings.SourceColumn.DataType, summarySettings.SourceColumn.FormatInfo)
            Catch
            End Try
        End If

        'Catch the first time when Min variable has not been initialized
        If firstTime Then
            min = rowCellValue
            firstTime = False
            Return
            ' Else if min is still null or DBNull then just return
            ' since min can't be more than null
        ElseIf min Is Nothing OrElse TypeOf min Is DBNull Then
            Return

            ' If the row's value is null and we get to this point, then we must not
            ' be ignoring nulls so just set min to null
        ElseIf rowCellValue Is Nothing OrElse TypeOf rowCellValue Is DBNull Then
            min = rowCellValue
            Return
        End If


        'At this point we should check if the rowCellValue is lessThan the min value.
        'If so, set min = to that rowCellValue
        'If the values can not be compared directly, compare their string representations
        If TypeOf rowCellValue Is IComparable AndAlso rowCellValue.GetType() Is min.GetType() Then
            If DirectCast(rowCellValue, IComparable).CompareTo(min) < 0 Then
                min = rowCellValue
            End If
        Else
            Dim minStr As String = min.ToString()
            Dim rowCellValueString As String = rowCellValue.ToString()
            'if the rowCellValue is less alphancumerically
            If [String].Compare(rowCellValueString, minStr, False, System.Globalization.CultureInfo.CurrentCulture) < 0 Then
                'min alphanumerically has replaced with this new min value
                min = rowCellValue
            End If
        End If


    End Sub

    Public Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
        Return min
    End Function

#End Region
End Class
