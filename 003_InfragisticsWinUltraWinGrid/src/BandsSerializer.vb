Public Class BandsSerializer

	Friend Sub Add(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub Clear(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Count() As Integer

	Friend Sub InitLayout(ByVal ParamArray args() As Object)
	End Sub

End Class
