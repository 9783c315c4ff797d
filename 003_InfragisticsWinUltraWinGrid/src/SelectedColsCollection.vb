''' <summary>
''' The selected column headers.
''' </summary>
Public Class SelectedColsCollection
	Inherits SubObjectsCollectionBase

	Friend Sub New()
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As ColumnHeader
		Get
			Return CType(Me.GetItem(index), ColumnHeader)
		End Get
	End Property

	Public Sub Add(ByVal item As ColumnHeader)
		If Not Me.Contains(item) Then
			Me.InternalAdd(item)
		End If
	End Sub

	Public Sub Remove(ByVal item As ColumnHeader)
		Me.InternalRemove(item)
	End Sub

	Public Sub Clear()
		Me.InternalClear()
	End Sub

End Class
