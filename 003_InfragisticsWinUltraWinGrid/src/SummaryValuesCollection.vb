Public Class SummaryValuesCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend Function GetFixedSummaryLineHeight(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Function GetFreeFormSummaryLineHeight(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Function GetSummaryFooterCaption() As String
		Return Nothing
	End Function

	Friend Function GetSummaryValueFor(ByVal ParamArray args() As Object) As SummaryValue
		Return Nothing
	End Function

	Friend Sub ResolveSummaryFooterCaptionAppearance(ByVal ParamArray args() As Object)
	End Sub

End Class
