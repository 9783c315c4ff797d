''' <summary>
''' The filter operand that stands for every non-blank value (the custom filter dialog offers it by its text).
''' </summary>
Public Class NonBlanksClass

	Public Shared ReadOnly Value As New NonBlanksClass()

	Public Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return "(NonBlanks)"
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return TypeOf obj Is NonBlanksClass
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return GetType(NonBlanksClass).GetHashCode()
	End Function

End Class
