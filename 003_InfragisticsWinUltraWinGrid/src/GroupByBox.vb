''' <summary>
''' The area above the rows where columns are dropped to group the rows by them.
''' </summary>
Public Class GroupByBox
	Inherits SubObjectBase

	Private ReadOnly layoutValue As UltraGridLayout
	Private hiddenValue As Boolean = False

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	Public Property Hidden() As Boolean
		Get
			Return Me.hiddenValue
		End Get
		Set(ByVal value As Boolean)
			Me.hiddenValue = value
		End Set
	End Property

	Friend ReadOnly Property HiddenResolved() As Boolean
		Get
			' The box shows only in the group-by view styles.
			Return Me.hiddenValue OrElse Me.layoutValue.ViewStyleImpl Is Nothing OrElse Not Me.layoutValue.ViewStyleImpl.SupportsGroupByRows
		End Get
	End Property

	Friend Sub InitializeFrom(ByVal groupByBox As GroupByBox, ByVal propertyCategories As PropertyCategories)
	End Sub

	Friend Sub Reset()
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property UIElement() As UIElement

End Class
