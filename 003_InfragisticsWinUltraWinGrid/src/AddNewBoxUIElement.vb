''' <summary>
''' The add-new box below the grid's rows.
''' </summary>
Public Class AddNewBoxUIElement
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

End Class
