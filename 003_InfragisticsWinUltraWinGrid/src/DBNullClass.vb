''' <summary>
''' The filter operand that stands for DBNull (the custom filter dialog offers it by its text).
''' </summary>
Public Class DBNullClass

	Public Shared ReadOnly Value As New DBNullClass()

	Public Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return "(DBNull)"
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return TypeOf obj Is DBNullClass
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return GetType(DBNullClass).GetHashCode()
	End Function

End Class
