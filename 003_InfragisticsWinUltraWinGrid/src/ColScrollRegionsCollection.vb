Public Class ColScrollRegionsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend Sub Clear(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Count() As Integer

	Friend ReadOnly Property DefaultActiveRegion() As Object

	Friend Sub DirtyMetrics(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property FirstVisibleRegion() As Object

	Friend Function GetEnumerator() As ColScrollRegionsCollection.ColScrollRegionEnumerator
		Return Nothing
	End Function

	Friend Function GetRegionFromOrigin(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend Sub InitFirstRegion(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InitializeMetrics(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property InitializingMetrics() As Boolean

	Friend Sub InitLayout(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SubObjectPropChanged() As Object

	Friend Sub CheckIfSizeChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend Function GetNextVisibleRegion(ByVal ParamArray args() As Object) As ColScrollRegion
		Return Nothing
	End Function

	Friend Function GetPreviousVisibleRegion(ByVal ParamArray args() As Object) As ColScrollRegion
		Return Nothing
	End Function

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

End Class
