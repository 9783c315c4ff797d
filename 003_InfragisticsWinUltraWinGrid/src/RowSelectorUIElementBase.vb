''' <summary>
''' Base of the row selector elements.
''' </summary>
Public MustInherit Class RowSelectorUIElementBase
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Friend Sub InternalInitAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.InitAppearance(appData, requestedProps)
	End Sub

End Class
