Public Class GroupsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend Sub Add(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ClearClonedGroups(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Count() As Integer

	Friend ReadOnly Property All() As Object

	Friend Function GetGroupFromInternalID(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

End Class
