''' <summary>
''' A button in the add-new box that adds a row to a band.
''' </summary>
Public Class AddNewRowButtonUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Accessible object of the AddNewRowButtonUIElement.
	''' </summary>
	Public Class AddNewButtonAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As AddNewRowButtonUIElement)
			MyBase.New(element, AccessibleRole.PushButton, SR.GetString("AccessibleName_AddNewButton"))
		End Sub
	End Class

End Class
