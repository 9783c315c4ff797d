Public Class EmptyStringClass

	Friend ReadOnly Property Value() As Object

End Class
