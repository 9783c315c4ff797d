Public MustInherit Class ViewStyleBase

	Friend Function GetLastDescendantRow(ByVal ParamArray args() As Object) As UltraGridRow
		Return Nothing
	End Function

	Friend ReadOnly Property HasMultiRowTiers() As Boolean

	Friend ReadOnly Property IsMultiBandDisplay() As Boolean

	Friend ReadOnly Property LastRow() As UltraGridRow

	Friend ReadOnly Property SupportsGroupByRows() As RowsCollection

	Friend ReadOnly Property HasFixedHeaders() As Boolean

	Friend Function IsLastRow(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

End Class
