''' <summary>
''' Base of the elements of a row.
''' </summary>
Public MustInherit Class RowUIElementBase
	Inherits UIElement

	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' Set when the row's top border is drawn over the headers above it.
	Friend topBorderOverlappedWithHeaders As Boolean = False

	Private clipSelfRectValue As Rectangle = Rectangle.Empty

	' The part of the row that is not covered by fixed rows; empty when it is not clipped.
	Friend ReadOnly Property ClipSelfRect() As Rectangle
		Get
			Return Me.clipSelfRectValue
		End Get
	End Property

	Friend ReadOnly Property Row() As UltraGridRow
		Get
			Return CType(Me.GetContext(GetType(UltraGridRow), True), UltraGridRow)
		End Get
	End Property

End Class
