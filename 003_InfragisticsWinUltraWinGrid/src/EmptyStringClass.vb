''' <summary>
''' The filter operand that stands for empty strings (the custom filter dialog offers it by its text).
''' </summary>
Public Class EmptyStringClass

	Public Shared ReadOnly Value As New EmptyStringClass()

	Public Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return "(Empty)"
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return TypeOf obj Is EmptyStringClass
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return GetType(EmptyStringClass).GetHashCode()
	End Function

End Class
