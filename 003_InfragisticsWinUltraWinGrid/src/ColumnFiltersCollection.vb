''' <summary>
''' The filters of a band's columns, one ColumnFilter a column (made when first asked for). A
''' row meets the collection when it meets the filter of every column.
''' </summary>
Public Class ColumnFiltersCollection
	Inherits SubObjectBase

	Private ReadOnly bandValue As UltraGridBand
	Private ReadOnly filters As New Hashtable()

	Friend Sub New(ByVal band As UltraGridBand)
		Me.bandValue = band
	End Sub

	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me.bandValue
		End Get
	End Property

	''' <summary>
	''' One filter for each column of the band.
	''' </summary>
	Public ReadOnly Property Count() As Integer
		Get
			Return Me.bandValue.Columns.Count
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As ColumnFilter
		Get
			Dim filter As ColumnFilter = CType(Me.filters(column), ColumnFilter)
			If filter Is Nothing Then
				filter = New ColumnFilter(column)
				Me.filters(column) = filter
			End If
			Return filter
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As ColumnFilter
		Get
			Return Me(Me.bandValue.Columns(index))
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As ColumnFilter
		Get
			Return Me(Me.bandValue.Columns(key))
		End Get
	End Property

	Friend Function HasColumnFilter(ByVal column As UltraGridColumn) As Boolean
		Return Me.filters.ContainsKey(column)
	End Function

	Friend Function HasColumnFilter(ByVal index As Integer) As Boolean
		Return Me.filters.ContainsKey(Me.bandValue.Columns(index))
	End Function

	''' <summary>
	''' Drops the conditions of every column's filter.
	''' </summary>
	Public Sub ClearAllFilters()
		For Each filter As ColumnFilter In Me.filters.Values
			filter.ClearFilterConditions()
		Next
	End Sub

	Friend Function MeetsCriteria(ByVal row As UltraGridRow) As Boolean
		For Each filter As ColumnFilter In Me.filters.Values
			If Not filter.MeetsCriteria(row) Then
				Return False
			End If
		Next
		Return True
	End Function

	Friend ReadOnly Property HasFilterConditions() As Boolean
		Get
			For Each filter As ColumnFilter In Me.filters.Values
				If filter.HasFilterConditions Then
					Return True
				End If
			Next
			Return False
		End Get
	End Property

End Class
