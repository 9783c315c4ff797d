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
		Return "[" & Me.column.Header.Caption & "]"
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Dim other As ColumnValueListDataValue = TryCast(obj, ColumnValueListDataValue)
		Return Not other Is Nothing AndAlso other.column Is Me.column
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return Me.column.GetHashCode()
	End Function

	Friend Function GetCaptionAsSingleLine(ByVal ParamArray args() As Object) As String
		Return Nothing
	End Function

End Class
