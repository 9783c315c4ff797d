''' <summary>
''' The columns of a column group, in their order.
''' </summary>
Public Class GroupColumnsCollection
	Inherits SubObjectsCollectionBase

	Private ReadOnly groupValue As UltraGridGroup

	Friend Sub New(ByVal group As UltraGridGroup)
		Me.groupValue = group
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
		Get
			Return CType(Me.GetItem(index), UltraGridColumn)
		End Get
	End Property

	Friend Overloads Sub InternalAdd(ByVal column As UltraGridColumn, ByVal visiblePosition As Integer, ByVal level As Integer)
		If visiblePosition >= 0 AndAlso visiblePosition < Me.List.Count Then
			Me.List.Insert(visiblePosition, column)
		Else
			Me.List.Add(column)
		End If
	End Sub

	Friend Overloads Sub InternalRemove(ByVal column As UltraGridColumn)
		MyBase.InternalRemove(column)
	End Sub

	Friend Sub GetVisiblePosition(ByVal value1 As UltraGridColumn, ByVal visiblePosition As Integer)
	End Sub

	Friend Sub SetLevel(ByVal value1 As UltraGridColumn, ByVal value2 As Short, ByVal levelChanged As Boolean)
	End Sub

	Friend Sub SetVisiblePosition(ByVal value1 As UltraGridColumn, ByVal value2 As Short, ByVal posChanged As Boolean)
	End Sub

	Friend Sub Swap(ByVal value1 As UltraGridColumn, ByVal swapColumn As UltraGridColumn)
	End Sub

End Class
