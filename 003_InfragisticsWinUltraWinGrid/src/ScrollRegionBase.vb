''' <summary>
''' A scroll region of the grid (a band of columns or of rows scrolled together).
''' </summary>
Public MustInherit Class ScrollRegionBase
	Inherits KeyedSubObjectBase

	Private ReadOnly layoutValue As UltraGridLayout

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.layoutValue
		End Get
	End Property

	Friend ReadOnly Property HasScrollBarInfo() As Boolean

	Friend ReadOnly Property ScrollBarInfo() As Object

End Class
