Namespace Serialization

	''' <summary>
	''' Resolves the types a saved layout names. A type written by any build of the grid
	''' (an assembly named Infragistics.Win.UltraWinGrid, of whatever version) is looked up by
	''' its full name in this assembly; every other type is left to the formatter.
	''' </summary>
	Friend NotInheritable Class Binder
		Inherits System.Runtime.Serialization.SerializationBinder

		Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
			If assemblyName IsNot Nothing AndAlso assemblyName.StartsWith("Infragistics.Win.UltraWinGrid") Then
				Return GetType(Binder).Assembly.GetType(typeName, False)
			End If

			Return Nothing
		End Function

	End Class

End Namespace
