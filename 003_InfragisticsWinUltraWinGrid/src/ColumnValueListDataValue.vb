Public Class ColumnValueListDataValue

	Friend ReadOnly Property column() As UltraGridColumn

	Friend Function GetCaptionAsSingleLine(ByVal ParamArray args() As Object) As String
		Return Nothing
	End Function

End Class
