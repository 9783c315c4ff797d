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

	Private scrollBarInfoValue As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo = Nothing

	''' <summary>
	''' The scroll bar of the region (made when first asked for).
	''' </summary>
	Friend ReadOnly Property ScrollBarInfo() As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo
		Get
			If Me.scrollBarInfoValue Is Nothing Then
				Me.scrollBarInfoValue = New Infragistics.Win.UltraWinScrollBar.ScrollBarInfo()
			End If
			Return Me.scrollBarInfoValue
		End Get
	End Property

	Friend ReadOnly Property HasScrollBarInfo() As Boolean
		Get
			Return Not Me.scrollBarInfoValue Is Nothing
		End Get
	End Property

End Class
