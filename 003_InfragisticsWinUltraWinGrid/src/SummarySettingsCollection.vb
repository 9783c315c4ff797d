Public Class SummarySettingsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend ReadOnly Property Band() As UltraGridBand

	Friend Sub GetFixedSummariesForLevel(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub GetFreeFormSummariesForLevel(ByVal ParamArray args() As Object)
	End Sub

	Friend Function HasFixedSummaries(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend Function HasFreeFormSummaries(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend Function IndexOf(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

End Class
