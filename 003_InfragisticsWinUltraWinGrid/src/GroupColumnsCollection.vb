Public Class GroupColumnsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend ReadOnly Property Count() As Integer

	Friend Sub GetVisiblePosition(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalAdd(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalRemove(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetLevel(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetVisiblePosition(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub Swap(ByVal ParamArray args() As Object)
	End Sub

	Friend Function IndexOf(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

End Class
