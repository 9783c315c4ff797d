''' <summary>
''' The header of a band.
''' </summary>
Public Class BandHeader
	Inherits HeaderBase

	Private ReadOnly bandValue As UltraGridBand

	Friend Sub New(ByVal band As UltraGridBand)
		Me.bandValue = band
	End Sub

	Public Overrides ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Protected Overrides ReadOnly Property DefaultCaption() As String
		Get
			Return Me.bandValue.Key
		End Get
	End Property

	''' <summary>
	''' The accessibility object of the band header.
	''' </summary>
	Public Class BandHeaderAccessibleObject
		Inherits AccessibleObjectWrapper

		Private ReadOnly item As BandHeader

		Public Sub New(ByVal item As BandHeader, ByVal parent As HeadersCollection.HeadersAccessibleObject)
			Me.item = item
		End Sub

		Public Overrides ReadOnly Property Role() As AccessibleRole
			Get
				Return AccessibleRole.ColumnHeader
			End Get
		End Property

		Public Overrides Property Name() As String
			Get
				Return Me.item.Caption
			End Get
			Set(ByVal value As String)
			End Set
		End Property
	End Class

	Friend ReadOnly Property OverallExtent() As Integer

End Class
