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
		Inherits AccessibleObjectWrapper

		Private ReadOnly item As GroupHeader

		Public Sub New(ByVal item As GroupHeader, ByVal parent As HeadersCollection.HeadersAccessibleObject)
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

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend ReadOnly Property Selected() As Boolean

End Class
