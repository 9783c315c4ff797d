Public Class UltraGridGroupByRow
	Inherits UltraGridRow

	Friend Property EditorContext() As Object

	Friend ReadOnly Property Column() As UltraGridColumn

End Class
