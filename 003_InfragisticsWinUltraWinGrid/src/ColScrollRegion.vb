''' <summary>
''' A column scroll region of the grid.
''' </summary>
Public Class ColScrollRegion
	Inherits ScrollRegionBase

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Friend ReadOnly Property ClippedExtent() As Integer

	Friend Sub DoDragScroll(ByVal ParamArray args() As Object)
	End Sub

	Friend Function DoesDragNeedScroll(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend ReadOnly Property Extent() As Integer

	Friend Const HORIZONTAL_SCROLLBAR_SMALL_CHANGE As Integer = 0

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend ReadOnly Property Position() As Integer

	Friend ReadOnly Property ScrollBarInfo() As Object

	Friend Sub ScrollHeaderIntoView(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetPivotCell(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetPivotItem(ByVal ParamArray args() As Object)
	End Sub

End Class
