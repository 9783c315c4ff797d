''' <summary>
''' The caption area at the top of the grid.
''' </summary>
Public Class CaptionAreaUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Accessible object of the CaptionAreaUIElement.
	''' </summary>
	Public Class CaptionAreaAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As CaptionAreaUIElement)
			MyBase.New(element, AccessibleRole.TitleBar, SR.GetString("AccessibleName_CaptionArea"))
		End Sub
	End Class

End Class
