Public Class DBNullClass

	Friend ReadOnly Property Value() As Object

End Class
