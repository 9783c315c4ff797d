''' <summary>
''' The selected items of one kind (rows, cells or column headers); an item is in it at most once.
''' </summary>
Public MustInherit Class SelectedItemsCollectionBase(Of TItem)
	Inherits SubObjectsCollectionBase

	Friend Sub New()
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As TItem
		Get
			Return CType(Me.GetItem(index), TItem)
		End Get
	End Property

	Public Sub Add(ByVal item As TItem)
		If Not Me.Contains(item) Then
			Me.InternalAdd(item)
		End If
	End Sub

	Public Sub Remove(ByVal item As TItem)
		Me.InternalRemove(item)
	End Sub

	Public Sub Clear()
		Me.InternalClear()
	End Sub

End Class
