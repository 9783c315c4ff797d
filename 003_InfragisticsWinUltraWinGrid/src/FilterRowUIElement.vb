''' <summary>
''' The element of the filter row.
''' </summary>
Public Class FilterRowUIElement
	Inherits RowUIElementBase

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' The filter row this element shows.
	Friend contextRow As UltraGridFilterRow = Nothing

	Friend Sub InitializeRow(ByVal row As UltraGridFilterRow)
		Me.contextRow = row
		Me.PrimaryContext = row
	End Sub

End Class
