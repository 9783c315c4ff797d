''' <summary>
''' The bands of a layout: band 0 holds the root rows, each further band the rows of a child list
''' (a relation of a DataTable or a list property of the items) under its ParentColumn.
''' </summary>
<Serializable()> _
Public Class BandsCollection
	Inherits SerializedItemsCollectionBase(Of UltraGridBand)

	<NonSerialized()> Private layoutValue As UltraGridLayout

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	''' <summary>
	''' Deserialization constructor: the saved bands, in their order.
	''' </summary>
	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub

	''' <summary>
	''' The layout the bands belong to.
	''' </summary>
	Public ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.layoutValue
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
		Get
			Return CType(Me.GetItem(index), UltraGridBand)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridBand
		Get
			Return CType(Me.GetItem(key), UltraGridBand)
		End Get
	End Property

	Public Shadows Function GetEnumerator() As BandEnumerator
		Return New BandEnumerator(Me)
	End Function

	Protected Overrides Function CreateArray() As Object()
		Return New UltraGridBand(Me.Count - 1) {}
	End Function

	Protected Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
		Get
			' Child bands of different parents may carry the same relation name.
			Return True
		End Get
	End Property

	''' <summary>
	''' Adds a band under parentColumn of parentBand (both Nothing for the root band). A band of
	''' oldBands with the same key and parent is taken again, so that what was set on it stays.
	''' </summary>
	Friend Function InternalAdd(ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn, ByVal oldBands As UltraGridBand()) As UltraGridBand
		Dim key As String = If(parentColumn Is Nothing, String.Empty, parentColumn.Key)
		Dim band As UltraGridBand = Nothing

		If Not oldBands Is Nothing AndAlso Not parentBand Is Nothing Then
			For Each old As UltraGridBand In oldBands
				If Not old Is Nothing AndAlso old.Key = key AndAlso Not old.ParentBand Is Nothing AndAlso old.ParentBand.Key = parentBand.Key Then
					band = old
					Exit For
				End If
			Next
		End If

		If band Is Nothing Then
			band = New UltraGridBand(Me, key)
		Else
			band.InternalSetBands(Me)
		End If

		band.InternalSetParent(parentBand, parentColumn)
		MyBase.InternalAdd(band)
		Return band
	End Function

	''' <summary>
	''' Adds a band as it is (used for loaded and copied bands).
	''' </summary>
	Friend Sub Add(ByVal band As UltraGridBand)
		MyBase.InternalAdd(band)
	End Sub

	Friend Sub Clear()
		Me.InternalClear()
	End Sub

	''' <summary>
	''' Removes every band but the root band and returns the removed ones.
	''' </summary>
	Friend Function ClearAllButBandZero() As UltraGridBand()
		Dim removed As New List(Of UltraGridBand)
		Do While Me.Count > 1
			removed.Add(Me(1))
			Me.InternalRemove(1)
		Loop
		Return removed.ToArray()
	End Function

	''' <summary>
	''' The band whose rows are the child rows of the given chaptered column, if there is one.
	''' </summary>
	Friend Function GetChildBand(ByVal column As UltraGridColumn) As UltraGridBand
		For i As Integer = 0 To Me.Count - 1
			If Me(i).ParentColumn Is column Then
				Return Me(i)
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Binds the root band to the grid's binding manager again (after loading or copying bands).
	''' </summary>
	Friend Sub InitializeListManager()
		If Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing OrElse Me.Count = 0 Then
			Return
		End If
		Dim grid As UltraGridBase = Me.Layout.Grid
		If Not grid.BindingManager Is Nothing Then
			Me(0).InitListManager(grid.BindingManager, grid.DataMember, Nothing)
		End If
	End Sub

	''' <summary>
	''' Points each band at its parent band and parent column, found by the keys the band kept.
	''' </summary>
	Friend Sub InitializeParentBandPointers(ByVal bands As BandsCollection)
		For i As Integer = 0 To Me.Count - 1
			Me(i).InitializeParentBandPointer(bands)
		Next
	End Sub

	Friend Sub InitLayout(ByVal layout As UltraGridLayout)
		Me.InitLayout(layout, False)
	End Sub

	Friend Sub InitLayout(ByVal layout As UltraGridLayout, ByVal calledFromEndInit As Boolean)
		If Me.layoutValue Is Nothing Then
			Me.layoutValue = layout
		End If
		For i As Integer = 0 To Me.Count - 1
			Me(i).InternalSetBands(Me)
		Next
		Me.InitializeParentBandPointers(Me)
		For i As Integer = 0 To Me.Count - 1
			Me(i).InitLayout(layout)
		Next
	End Sub

	''' <summary>
	''' Takes over the settings of the loaded bands into the bands of the same key.
	''' </summary>
	Friend Sub InitializeFrom(ByVal source As BandsCollection, ByVal categories As PropertyCategories)
		If source Is Nothing Then
			Return
		End If
		For i As Integer = 0 To source.Count - 1
			Dim loaded As UltraGridBand = source(i)
			Dim target As UltraGridBand = Nothing
			If i = 0 AndAlso Me.Count > 0 Then
				target = Me(0)
			ElseIf Me.Exists(loaded.Key) Then
				target = Me(loaded.Key)
			End If
			If Not target Is Nothing AndAlso Not target Is loaded Then
				target.InitializeFrom(loaded, categories)
			End If
		Next
	End Sub

	''' <summary>
	''' Replaces the bands with the ones a layout was loaded with (design time and EndInit).
	''' </summary>
	Friend Sub InternalCopyFromBandsSerializer(ByVal serializer As BandsSerializer, ByVal clearSerializer As Boolean)
		Me.InternalCopyFromBandsSerializer(serializer, clearSerializer, False)
	End Sub

	Friend Sub InternalCopyFromBandsSerializer(ByVal serializer As BandsSerializer, ByVal clearSerializer As Boolean, ByVal calledFromEndInit As Boolean)
		If serializer Is Nothing Then
			Return
		End If
		Me.InternalClear()
		For i As Integer = 0 To serializer.Count - 1
			Dim band As UltraGridBand = serializer(i)
			band.InternalSetBands(Me)
			MyBase.InternalAdd(band)
		Next
		If clearSerializer Then
			serializer.Clear()
		End If
		Me.InitLayout(Me.Layout, calledFromEndInit)
	End Sub

	Friend Sub InitAppearanceHolders()
	End Sub

	Protected Overrides Sub OnDispose()
		For i As Integer = 0 To Me.Count - 1
			Me(i).Dispose()
		Next
		Me.InternalClear()
		MyBase.OnDispose()
	End Sub

	Friend Sub ClearDrawCache()
	End Sub

	Friend Sub DirtyOrigins()
	End Sub

	Friend Sub OnBaseFontChanged()
	End Sub

End Class
