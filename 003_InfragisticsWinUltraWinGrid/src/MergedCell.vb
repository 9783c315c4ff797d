Public Class MergedCell

	Friend ReadOnly Property Band() As UltraGridBand

	Friend ReadOnly Property Column() As UltraGridColumn

	Friend Function ContainsCell(ByVal row2 As UltraGridRow) As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property ParentCollection() As RowsCollection

	Friend Sub ResolveAppearance(ByVal cachedAppData As Global.Infragistics.Win.AppearanceData, ByVal requestedProps As Global.Infragistics.Win.AppearancePropFlags, ByVal count As Boolean, ByVal none As ForceActive)
	End Sub

	Friend ReadOnly Property StartRow() As UltraGridRow

End Class
