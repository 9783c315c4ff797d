Public Class GroupByBox
	Inherits SubObjectBase

	Friend ReadOnly Property HiddenResolved() As Boolean

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SubObjectPropChanged() As Object

	Friend ReadOnly Property UIElement() As UIElement

End Class
