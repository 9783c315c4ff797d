''' <summary>
''' The selected cells.
''' </summary>
Public Class SelectedCellsCollection
	Inherits SubObjectsCollectionBase

	Friend Sub New()
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
		Get
			Return CType(Me.GetItem(index), UltraGridCell)
		End Get
	End Property

	Public Sub Add(ByVal item As UltraGridCell)
		If Not Me.Contains(item) Then
			Me.InternalAdd(item)
		End If
	End Sub

	Public Sub Remove(ByVal item As UltraGridCell)
		Me.InternalRemove(item)
	End Sub

	Public Sub Clear()
		Me.InternalClear()
	End Sub

End Class
