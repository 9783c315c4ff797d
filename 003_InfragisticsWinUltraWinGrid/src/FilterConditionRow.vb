''' <summary>
''' A row of the custom filter dialog's grid: an operator and an operand.
''' </summary>
Public Class FilterConditionRow

	Private operatorValue As Object = Nothing
	Private operandValue As Object = Nothing

	Public Sub New()
	End Sub

	Public Property [Operator]() As Object
		Get
			Return Me.operatorValue
		End Get
		Set(ByVal value As Object)
			Me.operatorValue = value
		End Set
	End Property

	Public Property Operand() As Object
		Get
			Return Me.operandValue
		End Get
		Set(ByVal value As Object)
			Me.operandValue = value
		End Set
	End Property

End Class
