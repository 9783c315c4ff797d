Public Class FilterRowCache

	Friend ReadOnly Property Length() As Object

End Class
