''' <summary>
''' A row scroll region of the grid.
''' </summary>
Public Class RowScrollRegion
	Inherits ScrollRegionBase

	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

	Private visibleRowsValue As VisibleRowsCollection = Nothing

	Friend ReadOnly Property VisibleRows() As VisibleRowsCollection
		Get
			If Me.visibleRowsValue Is Nothing Then
				Me.visibleRowsValue = New VisibleRowsCollection()
			End If
			Return Me.visibleRowsValue
		End Get
	End Property

	Friend Sub DoDragScroll(ByVal ParamArray args() As Object)
	End Sub

	Friend Function DoesDragNeedScroll(ByVal ParamArray args() As Object) As Object
		Return Nothing
	End Function

	Friend Property dontUpdateInOnScroll() As Boolean

	Friend Property FirstRow() As UltraGridRow

	Friend Function GetFirstVisibleRow(ByVal ParamArray args() As Object) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetLastVisibleRow(ByVal ParamArray args() As Object) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetNearestSameBandRow(ByVal ParamArray args() As Object) As VisibleRow
		Return Nothing
	End Function

	Friend Function GetPivotItem() As Object
		Return Nothing
	End Function

	Friend Function IsFirstScrollableRowVisible() As Boolean
		Return Nothing
	End Function

	Friend Function IsLastScrollableRowVisible(ByVal ParamArray args() As Object) As Boolean
		Return Nothing
	End Function

	Friend Sub KybdScroll(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend Sub RegenerateVisibleRows(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub Scroll(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub ScrollRowIntoView(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetDestroyVisibleRows(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub SetPivotItem(ByVal ParamArray args() As Object)
	End Sub

	Friend Sub EnsureScrollRegionFilled(ByVal ParamArray args() As Object)
	End Sub

End Class
