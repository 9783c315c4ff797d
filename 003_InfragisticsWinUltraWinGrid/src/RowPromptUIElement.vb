''' <summary>
''' The prompt text shown across a special row (such as the filter row).
''' </summary>
Public Class RowPromptUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' Positions the prompt element over the row's cell area and adds it to the parent,
	' reusing the old element when there is one.
	Friend Shared Sub AddRowPromptElementHelper(ByVal row As UltraGridSpecialRowBase, ByVal parent As UIElement, ByVal rect As Object, ByVal oldElement As RowPromptUIElement)
		If row Is Nothing OrElse parent Is Nothing Then
			Return
		End If
		Dim element As RowPromptUIElement = oldElement
		If element Is Nothing Then
			element = New RowPromptUIElement(parent)
		End If
		element.PrimaryContext = row
		element.Rect = If(TypeOf rect Is Rectangle, CType(rect, Rectangle), parent.RectInsideBorders)
		parent.ChildElements.Add(element)
	End Sub

End Class
