Public Class SpecialOperandClass

	Friend ReadOnly Property OperandType() As SpecialOperandClass

	Friend ReadOnly Property SpecialOperandType() As Object

End Class
