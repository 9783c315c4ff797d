Imports System.Globalization
Imports System.Resources

''' <summary>
''' The grid's own strings: messages, captions and names kept in the SR resource (SR.resx)
''' that the assembly ships.
''' </summary>
Friend NotInheritable Class SR

	Private Shared ReadOnly resources As New ResourceManager(GetType(SR).Namespace & ".SR", GetType(SR).Assembly)

	Private Sub New()
	End Sub

	''' <summary>
	''' Returns the text kept under the key, with the arguments put in its {0}, {1}...
	''' placeholders. A key the resource lacks is returned as it is.
	''' </summary>
	Friend Shared Function GetString(ByVal name As String, ByVal ParamArray args() As Object) As String
		Dim text As String = resources.GetString(name, CultureInfo.CurrentUICulture)

		If text Is Nothing Then
			Return name
		End If

		If args Is Nothing OrElse args.Length = 0 Then
			Return text
		End If

		Return String.Format(CultureInfo.CurrentCulture, text, args)
	End Function

End Class
