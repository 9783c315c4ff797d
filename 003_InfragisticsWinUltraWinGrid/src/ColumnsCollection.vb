''' <summary>
''' The columns of a band, in their order; bound columns come from the properties of the band's
''' list, unbound ones are added by code.
''' </summary>
<Serializable()> _
Public Class ColumnsCollection
	Inherits SerializedItemsCollectionBase(Of UltraGridColumn)

	<NonSerialized()> Private bandValue As UltraGridBand = Nothing

	Friend Sub New(ByVal band As UltraGridBand)
		Me.bandValue = band
	End Sub

	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub

	Friend Sub InitBand(ByVal band As UltraGridBand)
		Me.bandValue = band
		For i As Integer = 0 To Me.Count - 1
			Me(i).InitBand(band, False)
		Next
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

	''' <summary>
	''' The column with the key; an unknown key throws.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
		Get
			Dim column As UltraGridColumn = CType(Me.GetItem(key), UltraGridColumn)
			If column Is Nothing Then
				Throw New ArgumentException("No column has the key " & key & ".", "key")
			End If
			Return column
		End Get
	End Property

	Friend Function listInternal(ByVal index As Integer) As UltraGridColumn
		Return CType(Me.List(index), UltraGridColumn)
	End Function

	Public Shadows Function GetEnumerator() As ColumnEnumerator
		Return New ColumnEnumerator(Me)
	End Function

	Protected Overrides Function CreateArray() As Object()
		Return New UltraGridColumn(Me.Count - 1) {}
	End Function

	''' <summary>
	''' Adds an unbound column with a key of its own.
	''' </summary>
	Public Function Add() As UltraGridColumn
		Dim i As Integer = Me.Count
		Do While Me.Exists("Column" & i)
			i += 1
		Loop
		Return Me.Add("Column" & i)
	End Function

	''' <summary>
	''' Adds an unbound column with the given key.
	''' </summary>
	Public Function Add(ByVal key As String) As UltraGridColumn
		Me.ValidateKeyDoesNotExist(key)
		Dim column As New UltraGridColumn(Me.bandValue, key)
		Me.InternalAdd(column)
		Return column
	End Function

	Friend Overloads Sub InternalAdd(ByVal column As UltraGridColumn)
		MyBase.InternalAdd(column)
	End Sub

	''' <summary>
	''' Removes an unbound column; bound columns follow the data and stay.
	''' </summary>
	Public Sub Remove(ByVal column As UltraGridColumn)
		If column.IsBound Then
			Throw New NotSupportedException("A bound column cannot be removed.")
		End If
		Me.InternalRemoveColumn(column)
	End Sub

	Friend Sub InternalRemoveColumn(ByVal column As UltraGridColumn)
		If Not Me.bandValue Is Nothing AndAlso Me.bandValue.HasSortedColumns Then
			Dim index As Integer = Me.bandValue.SortedColumns.GetColumnIndex(column)
			If index >= 0 Then
				Me.bandValue.SortedColumns.Remove(index)
			End If
		End If
		MyBase.InternalRemove(column)
	End Sub

	''' <summary>
	''' Moves a column to the given position.
	''' </summary>
	Friend Sub MoveTo(ByVal column As UltraGridColumn, ByVal position As Integer)
		Dim index As Integer = -1
		For i As Integer = 0 To Me.List.Count - 1
			If Me.List(i) Is column Then
				index = i
				Exit For
			End If
		Next
		If index < 0 OrElse index = position Then
			Return
		End If
		Me.List.RemoveAt(index)
		Me.List.Insert(Math.Min(position, Me.List.Count), column)
	End Sub

	Friend ReadOnly Property BoundColumnsCount() As Integer
		Get
			Dim count As Integer = 0
			For i As Integer = 0 To Me.Count - 1
				If Me(i).IsBound Then
					count += 1
				End If
			Next
			Return count
		End Get
	End Property

	Friend ReadOnly Property ChapteredColumnsCount() As Integer
		Get
			Dim count As Integer = 0
			For i As Integer = 0 To Me.Count - 1
				If Me(i).IsChaptered Then
					count += 1
				End If
			Next
			Return count
		End Get
	End Property

	''' <summary>
	''' Whether a column other than the given one is shown.
	''' </summary>
	Friend Function AreThereAnyOtherVisibleColumns(ByVal column As UltraGridColumn) As Boolean
		For i As Integer = 0 To Me.Count - 1
			If Not Me(i) Is column AndAlso Not Me(i).Hidden Then
				Return True
			End If
		Next
		Return False
	End Function

	Protected Overrides Sub OnDispose()
		For i As Integer = 0 To Me.Count - 1
			Me(i).Dispose()
		Next
		MyBase.OnDispose()
	End Sub

End Class
