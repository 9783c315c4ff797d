Public Class UltraGridGroup
	Inherits KeyedSubObjectBase

	Friend ReadOnly Property Band() As UltraGridBand

	Friend Function Clone(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property Columns() As GroupColumnsCollection

	Friend ReadOnly Property Header() As HeaderBase

	Friend ReadOnly Property Hidden() As Boolean

	Friend ReadOnly Property LastItem() As Boolean

	Friend ReadOnly Property OverallWidth() As Integer

	Friend Sub Reset(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetPositionInfo(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub AdjustAllColumnWidths(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub CalculateHeaderRect(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub GetColumnWidthRange(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property InternalID() As Integer

	Friend Sub ResolveAppearance(ByVal ParamArray args() As Object)
	End Sub

End Class
