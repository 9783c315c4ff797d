Public MustInherit Class ViewStyleBase

	Friend Function GetLastDescendantRow(ByVal ParamArray args() As Object) As UltraGridRow
		Return Nothing
	End Function

	Friend ReadOnly Property HasMultiRowTiers() As Boolean

	Friend ReadOnly Property IsMultiBandDisplay() As Boolean

	Friend ReadOnly Property LastRow() As UltraGridRow

	Friend ReadOnly Property SupportsGroupByRows() As RowsCollection

End Class
