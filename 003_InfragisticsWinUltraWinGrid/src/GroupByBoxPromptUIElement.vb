''' <summary>
''' The prompt text in the empty group-by box.
''' </summary>
Public Class GroupByBoxPromptUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Accessible object of the GroupByBoxPromptUIElement.
	''' </summary>
	Public Class GroupByPromptAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As GroupByBoxPromptUIElement)
			MyBase.New(element, AccessibleRole.StaticText, SR.GetString("AccessibleName_GroupByPrompt"))
		End Sub
	End Class

End Class
