''' <summary>
''' A value-list entry of the custom filter dialog that stands for another column (compare with
''' that column's value).
''' </summary>
Public Class ColumnValueListDataValue

	Friend column As UltraGridColumn

	Friend Sub New(ByVal column As UltraGridColumn)
		Me.column = column
	End Sub

	Public Overrides Function ToString() As String
		Return ColumnValueListDataValue.ToString(Me.column)
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Dim other As ColumnValueListDataValue = TryCast(obj, ColumnValueListDataValue)
		Return Not other Is Nothing AndAlso other.column Is Me.column
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return Me.column.GetHashCode()
	End Function

	''' <summary>
	''' The column's caption on one line, as the dialog shows it.
	''' </summary>
	Friend Shared Function GetCaptionAsSingleLine(ByVal column As UltraGridColumn) As String
		Dim caption As String = If(column.Header.Caption, String.Empty)
		Return caption.Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
	End Function

	Friend Overloads Shared Function ToString(ByVal column As UltraGridColumn) As String
		Return "[" & ColumnValueListDataValue.GetCaptionAsSingleLine(column) & "]"
	End Function

End Class
