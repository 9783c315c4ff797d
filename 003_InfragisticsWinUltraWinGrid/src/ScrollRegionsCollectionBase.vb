''' <summary>
''' The scroll regions of a layout (column or row regions); there is always a first one.
''' </summary>
Public MustInherit Class ScrollRegionsCollectionBase(Of TRegion As ScrollRegionBase)
	Inherits KeyedSubObjectsCollectionBase

	''' <summary>
	''' Walks the regions; Current is typed as a region.
	''' </summary>
	Public Class RegionEnumerator
		Inherits DisposableObjectEnumeratorBase

		Public Sub New(ByVal regions As ScrollRegionsCollectionBase(Of TRegion))
			MyBase.New(regions)
		End Sub

		Public Shadows ReadOnly Property Current() As TRegion
			Get
				Return CType(MyBase.Current, TRegion)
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

	Default Public ReadOnly Property Item(ByVal index As Integer) As TRegion
		Get
			Return CType(Me.GetItem(index), TRegion)
		End Get
	End Property

	''' <summary>
	''' A new region of this collection's kind in the layout.
	''' </summary>
	Protected MustOverride Function CreateRegion(ByVal layout As UltraGridLayout) As TRegion

	''' <summary>
	''' Makes the first region when there is none.
	''' </summary>
	Friend Sub InitFirstRegion()
		If MyBase.Count = 0 Then
			Me.InternalAdd(Me.CreateRegion(Me.layoutValue))
		End If
	End Sub

	Friend Sub Clear()
		Me.InternalClear()
	End Sub

	Friend ReadOnly Property DefaultActiveRegion() As TRegion

	''' <summary>
	''' The first region (made when there is none yet).
	''' </summary>
	Friend ReadOnly Property FirstVisibleRegion() As Object
		Get
			Me.InitFirstRegion()
			Return Me(0)
		End Get
	End Property

	Friend Function GetNextVisibleRegion(ByVal activeRegion As TRegion, ByVal value2 As Boolean) As TRegion
		Return Nothing
	End Function

	Friend Function GetPreviousVisibleRegion(ByVal activeRegion As TRegion, ByVal value2 As Boolean) As TRegion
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

End Class
