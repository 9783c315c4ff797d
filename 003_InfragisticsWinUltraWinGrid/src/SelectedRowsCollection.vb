''' <summary>
''' The selected rows.
''' </summary>
Public Class SelectedRowsCollection
	Inherits SubObjectsCollectionBase

	Friend Sub New()
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
		Get
			Return CType(Me.GetItem(index), UltraGridRow)
		End Get
	End Property

	Public Sub Add(ByVal item As UltraGridRow)
		If Not Me.Contains(item) Then
			Me.InternalAdd(item)
		End If
	End Sub

	Public Sub Remove(ByVal item As UltraGridRow)
		Me.InternalRemove(item)
	End Sub

	Public Sub Clear()
		Me.InternalClear()
	End Sub

End Class
