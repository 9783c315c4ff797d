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
		Inherits HeaderBase.HeaderAccessibleObject

		Public Sub New(ByVal item As BandHeader, ByVal parent As HeadersCollection.HeadersAccessibleObject)
			MyBase.New(item, parent)
		End Sub
	End Class

	''' <summary>
	''' How wide the band's header is: its shown columns side by side.
	''' </summary>
	Friend ReadOnly Property OverallExtent() As Integer
		Get
			Dim extent As Integer = 0
			For Each column As UltraGridColumn In Me.bandValue.GetOrderedVisibleColumns()
				extent += column.Width
			Next
			Return extent
		End Get
	End Property

End Class
