''' <summary>
''' The header of a column group.
''' </summary>
Public Class GroupHeader
	Inherits HeaderBase

	Private ReadOnly groupValue As UltraGridGroup

	Friend Sub New(ByVal group As UltraGridGroup)
		Me.groupValue = group
	End Sub

	Public ReadOnly Property Group() As UltraGridGroup
		Get
			Return Me.groupValue
		End Get
	End Property

	Public Overrides ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.groupValue.Band
		End Get
	End Property

	Protected Overrides ReadOnly Property DefaultCaption() As String
		Get
			Return Me.groupValue.Key
		End Get
	End Property

	''' <summary>
	''' The accessibility object of the group header.
	''' </summary>
	Public Class GroupHeaderAccessibleObject
		Inherits HeaderBase.HeaderAccessibleObject

		Public Sub New(ByVal item As GroupHeader, ByVal parent As HeadersCollection.HeadersAccessibleObject)
			MyBase.New(item, parent)
		End Sub
	End Class

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend ReadOnly Property Selected() As Boolean

End Class
