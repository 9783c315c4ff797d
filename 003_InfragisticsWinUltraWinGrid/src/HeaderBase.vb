Public Class HeaderBase
	Inherits SubObjectBase

	Friend ReadOnly Property Band() As UltraGridBand

	Friend Sub GetDimensions(ByVal ParamArray args() As Object)
	End Sub

	Friend Function GetFirstVisibleCol(ByVal ParamArray args() As Object) As UltraGridColumn
		Return Nothing
	End Function

	Friend Function GetOnScreenOrigin(ByVal ParamArray args() As Object) As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property Hidden() As Boolean

	Friend ReadOnly Property IsGroup() As Boolean

	Friend Sub OnFixedHeaderIndicatorClicked(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetDragBitmap(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub Synchronize(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property FixedHeaderIndicatorResolved() As Object

	Friend Sub InternalSetFixed(ByVal ParamArray args() As Object)
	End Sub

End Class
