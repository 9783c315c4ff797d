''' <summary>
''' The row scroll regions of a layout; there is always a first one.
''' </summary>
Public Class RowScrollRegionsCollection
	Inherits ScrollRegionsCollectionBase(Of RowScrollRegion)

	Public Class RowScrollRegionEnumerator
		Inherits ScrollRegionsCollectionBase(Of RowScrollRegion).RegionEnumerator

		Public Sub New(ByVal regions As RowScrollRegionsCollection)
			MyBase.New(regions)
		End Sub
	End Class

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Protected Overrides Function CreateRegion(ByVal layout As UltraGridLayout) As RowScrollRegion
		Return New RowScrollRegion(layout)
	End Function

	Public Shadows Function GetEnumerator() As RowScrollRegionEnumerator
		Return New RowScrollRegionEnumerator(Me)
	End Function

	Friend Sub DirtyAllVisibleRows(Optional ByVal value1 As Boolean = Nothing)
	End Sub

	Friend Sub InitializeFrom(ByVal rowScrollRegions As RowScrollRegionsCollection, ByVal propertyCategories As PropertyCategories)
	End Sub

	Friend Sub RemoveAt(ByVal value1 As Integer)
	End Sub

End Class
