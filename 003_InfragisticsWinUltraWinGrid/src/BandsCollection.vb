Public Class BandsCollection
	Inherits KeyedSubObjectsCollectionBase

	Friend ReadOnly Property Count() As Integer

	Friend Function Exists(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetChildBand(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Function GetEnumerator() As BandEnumerator
		Return Nothing
	End Function

	Friend Sub InitializeListManager(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InitializeParentBandPointers(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InitLayout(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalAdd(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub InternalCopyFromBandsSerializer(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend ReadOnly Property SubObjectPropChanged() As Object

End Class
