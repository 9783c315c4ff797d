''' <summary>
''' The column groups of a band.
''' </summary>
Public Class GroupsCollection
	Inherits KeyedSubObjectsCollectionBase

	Private ReadOnly bandValue As UltraGridBand

	Friend Sub New(ByVal band As UltraGridBand)
		Me.bandValue = band
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridGroup
		Get
			Return CType(Me.GetItem(index), UltraGridGroup)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridGroup
		Get
			Return CType(Me.GetItem(key), UltraGridGroup)
		End Get
	End Property

	Public Function Add(ByVal key As String) As UltraGridGroup
		Dim group As New UltraGridGroup(Me.bandValue, key)
		Me.InternalAdd(group)
		Return group
	End Function

	''' <summary>
	''' The group with the given internal id (its position), if any.
	''' </summary>
	Friend Function GetGroupFromInternalID(ByVal id As Integer) As UltraGridGroup
		Return If(id >= 0 AndAlso id < Me.Count, Me(id), Nothing)
	End Function
	Friend Function Add(ByVal group As UltraGridGroup) As Integer
		Return Me.InternalAdd(group)
	End Function

	Friend Sub ClearClonedGroups()
	End Sub

End Class
