''' <summary>
''' The columns a band's rows are sorted by, first one first; each column's SortIndicator gives
''' its direction. Changing it bumps SortVersion, which makes the rows sort themselves again.
''' </summary>
Public Class SortedColumnsCollection
	Inherits SubObjectsCollectionBase

	Private ReadOnly bandValue As UltraGridBand
	Private sortVersionValue As Integer = 0

	Friend Sub New(ByVal band As UltraGridBand)
		Me.bandValue = band
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
		Get
			Return CType(Me.GetItem(index), UltraGridColumn)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
		Get
			Dim index As Integer = Me.IndexOf(key)
			Return If(index < 0, Nothing, Me(index))
		End Get
	End Property

	''' <summary>
	''' Sorts by the column in the given direction, after the columns already sorted by.
	''' </summary>
	Public Sub Add(ByVal column As UltraGridColumn, ByVal descending As Boolean)
		Me.bandValue.SetSortedColumn(column, If(descending, SortIndicator.Descending, SortIndicator.Ascending), True, False)
	End Sub

	''' <summary>
	''' Stops sorting by any column.
	''' </summary>
	Public Sub Clear()
		For i As Integer = Me.Count - 1 To 0 Step -1
			Dim column As UltraGridColumn = Me(i)
			Me.InternalRemove(i)
			column.InternalSetSortIndicator(SortIndicator.None)
		Next
		Me.OnSortChanged()
	End Sub

	Friend Sub InternalAddColumn(ByVal column As UltraGridColumn)
		Me.InternalAdd(column)
		Me.BumpSortVersion()
	End Sub

	Friend Sub Remove(ByVal index As Integer)
		Me.InternalRemove(index)
		Me.BumpSortVersion()
	End Sub

	Public Overloads Function IndexOf(ByVal key As String) As Integer
		For i As Integer = 0 To Me.Count - 1
			If String.Compare(Me(i).Key, key, True) = 0 Then
				Return i
			End If
		Next
		Return -1
	End Function

	Public Function Exists(ByVal key As String) As Boolean
		Return Me.IndexOf(key) >= 0
	End Function

	Friend Function GetColumnIndex(ByVal column As UltraGridColumn) As Integer
		Return Me.IndexOf(column)
	End Function

	Friend ReadOnly Property LastGroupByColumn() As UltraGridColumn
		Get
			Dim last As UltraGridColumn = Nothing
			For i As Integer = 0 To Me.Count - 1
				If Me(i).IsGroupByColumn Then
					last = Me(i)
				End If
			Next
			Return last
		End Get
	End Property

	Friend ReadOnly Property SortVersion() As Integer
		Get
			Return Me.sortVersionValue
		End Get
	End Property

	Friend Sub BumpSortVersion()
		Me.sortVersionValue += 1
	End Sub

	''' <summary>
	''' The sort changed: the rows sort themselves again when next read, and are drawn again.
	''' </summary>
	Friend Sub OnSortChanged()
		Me.BumpSortVersion()
		If Not Me.bandValue.Layout Is Nothing Then
			Me.bandValue.Layout.BumpGrandVerifyVersion()
			Me.bandValue.Layout.DirtyGridElement()
		End If
	End Sub

End Class
