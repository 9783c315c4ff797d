Public Class BlanksClass

	Friend ReadOnly Property Value() As Object

End Class
