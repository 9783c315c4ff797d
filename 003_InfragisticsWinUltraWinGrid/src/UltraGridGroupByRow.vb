Public Class UltraGridGroupByRow
	Inherits UltraGridRow

	Friend Property EditorContext() As Object

End Class
