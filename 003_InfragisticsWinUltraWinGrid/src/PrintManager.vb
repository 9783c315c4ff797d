Public Class PrintManager

	Friend Sub BeginPrint(ByVal ParamArray args() As Object)
	End Sub

End Class
