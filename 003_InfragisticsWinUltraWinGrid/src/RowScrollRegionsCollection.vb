''' <summary>
''' The row scroll regions of a layout; there is always a first one.
''' </summary>
Public Class RowScrollRegionsCollection
	Inherits KeyedSubObjectsCollectionBase

	''' <summary>
	''' Walks the regions; Current is typed as a region.
	''' </summary>
	Public Class RowScrollRegionEnumerator
		Inherits DisposableObjectEnumeratorBase

		Public Sub New(ByVal regions As RowScrollRegionsCollection)
			MyBase.New(regions)
		End Sub

		Public Shadows ReadOnly Property Current() As RowScrollRegion
			Get
				Return CType(MyBase.Current, RowScrollRegion)
			End Get
		End Property
	End Class

	Private ReadOnly layoutValue As UltraGridLayout

	Friend Sub New(ByVal layout As UltraGridLayout)
		Me.layoutValue = layout
	End Sub

	Friend ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.layoutValue
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Integer) As RowScrollRegion
		Get
			Return CType(Me.GetItem(index), RowScrollRegion)
		End Get
	End Property

	Public Shadows Function GetEnumerator() As RowScrollRegionEnumerator
		Return New RowScrollRegionEnumerator(Me)
	End Function

	''' <summary>
	''' Makes the first region when there is none.
	''' </summary>
	Friend Sub InitFirstRegion()
		If MyBase.Count = 0 Then
			Me.InternalAdd(New RowScrollRegion(Me.layoutValue))
		End If
	End Sub

	Friend Sub Clear()
		Me.InternalClear()
	End Sub

	Friend ReadOnly Property DefaultActiveRegion() As RowScrollRegion

	Friend Sub DirtyAllVisibleRows(Optional ByVal value1 As Boolean = Nothing)
	End Sub

	Friend ReadOnly Property FirstVisibleRegion() As Object

	Friend Function GetNextVisibleRegion(ByVal activeRowScrollRegion As RowScrollRegion, ByVal value2 As Boolean) As RowScrollRegion
		Return Nothing
	End Function

	Friend Function GetPreviousVisibleRegion(ByVal activeRowScrollRegion As RowScrollRegion, ByVal value2 As Boolean) As RowScrollRegion
		Return Nothing
	End Function

	Friend Sub InitLayout(ByVal value1 As UltraGridLayout)
	End Sub

	Friend Sub Reset()
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend Sub CheckIfSizeChanged()
	End Sub

	Friend Sub InitializeFrom(ByVal rowScrollRegions As RowScrollRegionsCollection, ByVal propertyCategories As PropertyCategories)
	End Sub

	Friend Sub RemoveAt(ByVal value1 As Integer)
	End Sub

End Class
