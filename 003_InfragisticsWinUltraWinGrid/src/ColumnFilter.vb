Public Class ColumnFilter
	Inherits SubObjectBase

	Friend Sub ClearFilterConditions(ByVal ParamArray args() As Object)
	End Sub

	Friend Function Clone() As ColumnFilter
		Return Nothing
	End Function

	Friend ReadOnly Property Column() As UltraGridColumn

	Friend ReadOnly Property FilterConditions() As FilterCondition

	Friend Property filterOperandModifiedSinceLastApply() As Boolean

	Friend Property filterOperatorModifiedSinceLastApply() As Boolean

	Friend Property filterRowOperandValue() As Object

	Friend Property filterRowOperatorEditorContext() As Object

	Friend Property filterRowOperatorValue() As Object

	Friend Shared Function GetLogicalOperatorText(ByVal ParamArray args() As Object) As String
		Return Nothing
	End Function

	Friend ReadOnly Property HasFilterConditions() As Boolean

	Friend Sub InitializeFrom(ByVal ParamArray args() As Object)
	End Sub

	Friend Property LogicalOperator() As Object

End Class
