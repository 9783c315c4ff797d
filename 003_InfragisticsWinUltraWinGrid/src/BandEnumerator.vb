Public Class BandEnumerator
	Inherits DisposableObjectEnumeratorBase

	Friend ReadOnly Property Current() As Object

	Friend Function MoveNext() As Object
		Return Nothing
	End Function

End Class
