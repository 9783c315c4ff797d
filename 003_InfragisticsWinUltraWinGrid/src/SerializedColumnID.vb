Public Class SerializedColumnID

	Friend ReadOnly Property Bound() As Object

	Friend ReadOnly Property RelativeIndex() As Integer

End Class
