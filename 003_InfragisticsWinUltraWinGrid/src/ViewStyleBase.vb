''' <summary>
''' How the layout shows its bands (one band, bands below one another, side by side, grouped by).
''' </summary>
Public MustInherit Class ViewStyleBase

	Private ReadOnly layoutValue As UltraGridLayout

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.layoutValue
		End Get
	End Property

	Friend Overridable ReadOnly Property IsMultiBandDisplay() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Overridable ReadOnly Property SupportsGroupByRows() As Boolean
		Get
			Return False
		End Get
	End Property

	Friend Function GetLastDescendantRow(ByVal preRow As UltraGridRow) As UltraGridRow
		Return Nothing
	End Function

	Friend ReadOnly Property HasMultiRowTiers() As Boolean

	Friend ReadOnly Property LastRow() As UltraGridRow

	Friend ReadOnly Property HasFixedHeaders() As Boolean

	Friend Function IsLastRow(ByVal lastVisibleRow As UltraGridRow) As Boolean
		Return Nothing
	End Function

End Class
