''' <summary>
''' The label of a band in the group-by box.
''' </summary>
Public Class GroupByBandLabelUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Accessible object of the GroupByBandLabelUIElement.
	''' </summary>
	Public Class GroupByBandlLabelAccessibleObject
		Inherits UIElementAccessibleObject

		Public Sub New(ByVal element As GroupByBandLabelUIElement)
			MyBase.New(element, AccessibleRole.StaticText, SR.GetString("AccessibleName_GroupByBandLabel"))
		End Sub
	End Class

End Class
