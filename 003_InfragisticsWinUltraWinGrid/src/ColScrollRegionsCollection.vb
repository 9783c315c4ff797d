''' <summary>
''' The column scroll regions of a layout; there is always a first one.
''' </summary>
Public Class ColScrollRegionsCollection
	Inherits ScrollRegionsCollectionBase(Of ColScrollRegion)

	Public Class ColScrollRegionEnumerator
		Inherits ScrollRegionsCollectionBase(Of ColScrollRegion).RegionEnumerator

		Public Sub New(ByVal regions As ColScrollRegionsCollection)
			MyBase.New(regions)
		End Sub
	End Class

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Protected Overrides Function CreateRegion(ByVal layout As UltraGridLayout) As ColScrollRegion
		Return New ColScrollRegion(layout)
	End Function

	Public Shadows Function GetEnumerator() As ColScrollRegionEnumerator
		Return New ColScrollRegionEnumerator(Me)
	End Function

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

	Friend Sub DirtyMetrics(Optional ByVal setScrollToBeginning As Boolean = Nothing)
	End Sub

	Friend Sub InitializeMetrics()
	End Sub

	Friend ReadOnly Property InitializingMetrics() As Boolean

	Friend Sub InitializeFrom(ByVal colScrollRegions As ColScrollRegionsCollection, ByVal propertyCategories As PropertyCategories)
	End Sub

End Class
