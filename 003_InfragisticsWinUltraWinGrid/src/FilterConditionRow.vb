Public Class FilterConditionRow

	Friend Property Operand() As Object

	Friend Property Operator() As Object

End Class
