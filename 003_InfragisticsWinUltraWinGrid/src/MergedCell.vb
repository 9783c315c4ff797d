Public Class MergedCell

	Friend ReadOnly Property Band() As UltraGridBand

	Friend ReadOnly Property Column() As UltraGridColumn

	Friend Function ContainsCell(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property ParentCollection() As RowsCollection

	Friend Sub ResolveAppearance(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property StartRow() As UltraGridRow

End Class
