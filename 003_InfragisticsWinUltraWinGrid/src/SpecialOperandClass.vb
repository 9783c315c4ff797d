''' <summary>
''' An example operand the custom filter dialog offers (a regular expression, ...).
''' </summary>
Public Class SpecialOperandClass

	Friend Enum SpecialOperandType
		Regex
		Wildcard
	End Enum

	Private ReadOnly operandTypeValue As SpecialOperandType
	Private ReadOnly valueField As Object

	Friend Sub New(ByVal operandType As SpecialOperandType, ByVal value As Object)
		Me.operandTypeValue = operandType
		Me.valueField = value
	End Sub

	Friend ReadOnly Property OperandType() As SpecialOperandType
		Get
			Return Me.operandTypeValue
		End Get
	End Property

	Friend ReadOnly Property Value() As Object
		Get
			Return Me.valueField
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return If(Me.valueField Is Nothing, String.Empty, Me.valueField.ToString())
	End Function

End Class
