Public Class PrintManager

	Friend Sub BeginPrint(ByVal ParamArray args() As Object)
	End Sub

	Friend Property HasMorePages() As Boolean

	Friend ReadOnly Property PrinterMetricsGraphics() As Object

End Class
