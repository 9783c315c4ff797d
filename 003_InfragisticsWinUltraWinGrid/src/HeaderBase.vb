''' <summary>
''' A header of the grid (of a column, a group or a band): its caption and position.
''' </summary>
<Serializable()> _
Public MustInherit Class HeaderBase
	Inherits GridItemBase

	Friend Overrides ReadOnly Property IsItemSelected() As Boolean
		Get
			Return False
		End Get
	End Property

	Private captionValue As String = Nothing
	Private visiblePositionValue As Integer = -1
	<NonSerialized()> Friend proportionalResizeOverride As DefaultableBoolean = DefaultableBoolean.Default

	Friend Sub New()
	End Sub

	''' <summary>
	''' The band of the header.
	''' </summary>
	Public MustOverride ReadOnly Property Band() As UltraGridBand

	''' <summary>
	''' The text the header shows; without one set, the caption of what it heads.
	''' </summary>
	Public Property Caption() As String
		Get
			Return If(Me.captionValue, Me.DefaultCaption)
		End Get
		Set(ByVal value As String)
			Me.captionValue = value
		End Set
	End Property

	Friend ReadOnly Property HasCaption() As Boolean
		Get
			Return Not Me.captionValue Is Nothing
		End Get
	End Property

	Protected Overridable ReadOnly Property DefaultCaption() As String
		Get
			Return String.Empty
		End Get
	End Property

	Public Property VisiblePosition() As Integer
		Get
			Return Me.visiblePositionValue
		End Get
		Set(ByVal value As Integer)
			Me.visiblePositionValue = value
		End Set
	End Property

	Friend Sub InternalSetVisiblePosValue(ByVal value As Integer)
		Me.visiblePositionValue = value
	End Sub

	''' <summary>
	''' The accessibility object of a header: a column header whose name is the caption.
	''' </summary>
	Public Class HeaderAccessibleObject
		Inherits AccessibleObjectWrapper

		Private ReadOnly item As HeaderBase

		Public Sub New(ByVal item As HeaderBase, ByVal parent As HeadersCollection.HeadersAccessibleObject)
			Me.item = item
		End Sub

		Public Overrides ReadOnly Property Role() As AccessibleRole
			Get
				Return AccessibleRole.ColumnHeader
			End Get
		End Property

		Public Overrides Property Name() As String
			Get
				Return Me.item.Caption
			End Get
			Set(ByVal value As String)
			End Set
		End Property
	End Class

	Friend Sub CopyHeaderSettings(ByVal source As HeaderBase)
		Me.captionValue = source.captionValue
		Me.visiblePositionValue = source.visiblePositionValue
	End Sub

	<NonSerialized()> Private inBeforePosChanged As Boolean = False

	''' <summary>
	''' Marks the header as being inside a before-position-changed event.
	''' </summary>
	Friend Sub SetInBeforePosChanged(ByVal value As Boolean)
		Me.inBeforePosChanged = value
	End Sub

	Friend ReadOnly Property InBeforePosChangedEvent() As Boolean
		Get
			Return Me.inBeforePosChanged
		End Get
	End Property

	Friend Sub GetDimensions(ByVal insidePreRowSelectors As PositionDimensions, ByVal onScreen As DimOriginBase, ByVal groupHeaderOrigin As Integer, ByVal groupHeaderHeight As Integer, ByVal scrollColumn As ColScrollRegion)
	End Sub

	Friend Function GetFirstVisibleCol(ByVal value1 As Boolean) As UltraGridColumn
		Return Nothing
	End Function

	Friend Function GetOnScreenOrigin(ByVal scrollColumn As ColScrollRegion, ByVal value2 As Boolean) As Integer
		Return Nothing
	End Function

	Friend ReadOnly Property Hidden() As Boolean

	Friend ReadOnly Property IsGroup() As Boolean

	Friend Sub OnFixedHeaderIndicatorClicked(ByVal scrollRegion As ColScrollRegion)
	End Sub

	Friend Sub SetDragBitmap(ByVal value1 As DragEffect, ByVal value2 As Boolean)
	End Sub

	Friend Sub Synchronize()
	End Sub

	Friend ReadOnly Property FixedHeaderIndicatorResolved() As Object

	Friend Sub InternalSetFixed(ByVal value1 As Boolean)
	End Sub

	Friend ReadOnly Property SizeResolved() As Size

End Class
