Public Class GroupsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend Sub Add(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ClearClonedGroups(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Count() As Integer

End Class
