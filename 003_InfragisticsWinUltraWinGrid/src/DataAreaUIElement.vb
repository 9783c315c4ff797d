''' <summary>
''' The area of the grid that holds the scroll regions and their rows.
''' </summary>
Public Class DataAreaUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' Set while a merged cell draws, so the next scroll does not use ScrollWindow.
	Friend dontUseUseScrollWindow As Boolean = False

	' True when the element belongs to the row-layout designer's preview.
	Friend ReadOnly Property RowLayoutDesignerElement() As Boolean
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' Accessible object of the DataAreaUIElement.
	''' </summary>
	Public Class DataAreaAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As DataAreaUIElement)
			MyBase.New(element, AccessibleRole.Table, SR.GetString("AccessibleName_DataArea"))
		End Sub
	End Class

End Class
