''' <summary>
''' A column scroll region of the grid.
''' </summary>
Public Class ColScrollRegion
	Inherits ScrollRegionBase

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Private originValue As Integer = 0
	Private extentValue As Integer = 0

	''' <summary>
	''' Where the region starts in the grid (client x).
	''' </summary>
	Friend Property Origin() As Integer
		Get
			Return Me.originValue
		End Get
		Set(ByVal value As Integer)
			Me.originValue = value
		End Set
	End Property

	''' <summary>
	''' How wide the region is.
	''' </summary>
	Friend Property Extent() As Integer
		Get
			Return Me.extentValue
		End Get
		Set(ByVal value As Integer)
			Me.extentValue = value
		End Set
	End Property

	Friend ReadOnly Property ClippedExtent() As Integer

	Friend Sub DoDragScroll(ByVal p As Point, ByVal timerInterval As Integer)
	End Sub

	Friend Function DoesDragNeedScroll(ByVal mouseLoc As Point, ByVal timerInterval As Integer) As Boolean
		Return Nothing
	End Function

	' The layout's default column scrollbar step. Its setter refuses zero and less, so Reset can go
	' through it.
	Friend Const HORIZONTAL_SCROLLBAR_SMALL_CHANGE As Integer = 1

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend ReadOnly Property Position() As Integer

	Friend Sub ScrollHeaderIntoView(ByVal firstNonFixedHeader As HeaderBase, ByVal value2 As Boolean)
	End Sub

	Friend Sub SetPivotCell(ByVal value1 As Object)
	End Sub

	Friend Sub SetPivotItem(ByVal value1 As Object)
	End Sub

End Class
