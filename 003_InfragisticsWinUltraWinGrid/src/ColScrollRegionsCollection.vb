''' <summary>
''' The column scroll regions of a layout; there is always a first one.
''' </summary>
Public Class ColScrollRegionsCollection
	Inherits KeyedSubObjectsCollectionBase

	''' <summary>
	''' Walks the regions; Current is typed as a region.
	''' </summary>
	Public Class ColScrollRegionEnumerator
		Inherits DisposableObjectEnumeratorBase

		Public Sub New(ByVal regions As ColScrollRegionsCollection)
			MyBase.New(regions)
		End Sub

		Public Shadows ReadOnly Property Current() As ColScrollRegion
			Get
				Return CType(MyBase.Current, ColScrollRegion)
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

	Default Public ReadOnly Property Item(ByVal index As Integer) As ColScrollRegion
		Get
			Return CType(Me.GetItem(index), ColScrollRegion)
		End Get
	End Property

	Public Shadows Function GetEnumerator() As ColScrollRegionEnumerator
		Return New ColScrollRegionEnumerator(Me)
	End Function

	''' <summary>
	''' Makes the first region when there is none.
	''' </summary>
	Friend Sub InitFirstRegion()
		If MyBase.Count = 0 Then
			Me.InternalAdd(New ColScrollRegion(Me.layoutValue))
		End If
	End Sub

	Friend Sub Clear()
		Me.InternalClear()
	End Sub

	''' <summary>
	''' The region that shows the given x (client coordinates); the last region takes whatever
	''' lies beyond the others.
	''' </summary>
	Friend Function GetRegionFromOrigin(ByVal x As Integer) As ColScrollRegion
		For i As Integer = 0 To MyBase.Count - 1
			Dim region As ColScrollRegion = Me(i)
			If x >= region.Origin AndAlso (x < region.Origin + region.Extent OrElse i = MyBase.Count - 1) Then
				Return region
			End If
		Next
		Return Nothing
	End Function

	Friend ReadOnly Property DefaultActiveRegion() As ColScrollRegion

	Friend Sub DirtyMetrics(Optional ByVal setScrollToBeginning As Boolean = Nothing)
	End Sub

	Friend ReadOnly Property FirstVisibleRegion() As Object

	Friend Sub InitializeMetrics()
	End Sub

	Friend ReadOnly Property InitializingMetrics() As Boolean

	Friend Sub InitLayout(ByVal value1 As UltraGridLayout)
	End Sub

	Friend Sub Reset()
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend Sub CheckIfSizeChanged()
	End Sub

	Friend Function GetNextVisibleRegion(ByVal activeColScrollRegion As ColScrollRegion, ByVal value2 As Boolean) As ColScrollRegion
		Return Nothing
	End Function

	Friend Function GetPreviousVisibleRegion(ByVal activeColScrollRegion As ColScrollRegion, ByVal value2 As Boolean) As ColScrollRegion
		Return Nothing
	End Function

	Friend Sub InitializeFrom(ByVal colScrollRegions As ColScrollRegionsCollection, ByVal propertyCategories As PropertyCategories)
	End Sub

End Class
