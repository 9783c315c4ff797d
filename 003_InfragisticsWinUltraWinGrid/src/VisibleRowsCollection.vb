''' <summary>
''' The rows a row scroll region shows.
''' </summary>
Public Class VisibleRowsCollection
	Inherits SubObjectsCollectionBase

	''' <summary>
	''' Walks the visible rows; Current is typed as a visible row.
	''' </summary>
	Public Class VisibleRowEnumerator
		Inherits DisposableObjectEnumeratorBase

		Public Sub New(ByVal rows As VisibleRowsCollection)
			MyBase.New(rows)
		End Sub

		Public Shadows ReadOnly Property Current() As VisibleRow
			Get
				Return CType(MyBase.Current, VisibleRow)
			End Get
		End Property
	End Class

	Friend Sub New()
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As VisibleRow
		Get
			Return CType(Me.GetItem(index), VisibleRow)
		End Get
	End Property

	Public Shadows Function GetEnumerator() As VisibleRowEnumerator
		Return New VisibleRowEnumerator(Me)
	End Function

End Class
