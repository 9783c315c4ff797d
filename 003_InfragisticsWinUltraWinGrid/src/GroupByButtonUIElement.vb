''' <summary>
''' The button of a grouped-by column in the group-by box.
''' </summary>
Public Class GroupByButtonUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Accessible object of the GroupByButtonUIElement.
	''' </summary>
	Public Class GroupByButtonAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As GroupByButtonUIElement)
			MyBase.New(element, AccessibleRole.PushButton, SR.GetString("AccessibleName_GroupByButton"))
		End Sub
	End Class

End Class
