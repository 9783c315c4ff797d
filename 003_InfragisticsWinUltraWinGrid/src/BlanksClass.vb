''' <summary>
''' The filter operand that stands for blanks (the custom filter dialog offers it by its text).
''' </summary>
Public Class BlanksClass

	Public Shared ReadOnly Value As New BlanksClass()

	Public Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return "(Blanks)"
	End Function

	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return TypeOf obj Is BlanksClass
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return GetType(BlanksClass).GetHashCode()
	End Function

End Class
