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

	Friend Sub DoDragScroll(ByVal p As Point, ByVal timerInterval As Integer)
	End Sub

	Friend Function DoesDragNeedScroll(ByVal mouseLoc As Point, ByVal timerInterval As Integer) As Boolean
		Return Nothing
	End Function

	Friend Property dontUpdateInOnScroll() As Boolean

	Friend Property FirstRow() As UltraGridRow

	Friend Function GetFirstVisibleRow(ByVal band As UltraGridBand, ByVal cellNavigation As Boolean, ByVal fixedOnTop As Boolean) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetLastVisibleRow(ByVal band As UltraGridBand, ByVal cellNavigation As Boolean, ByVal fixedOnBottom As Boolean) As UltraGridRow
		Return Nothing
	End Function

	Friend Function GetNearestSameBandRow(ByVal point As Point, ByVal value2 As GridItemBase) As VisibleRow
		Return Nothing
	End Function

	Friend Function GetPivotItem() As Object
		Return Nothing
	End Function

	Friend Function IsFirstScrollableRowVisible() As Boolean
		Return Nothing
	End Function

	Friend Function IsLastScrollableRowVisible(Optional ByVal value1 As Boolean = Nothing) As Boolean
		Return Nothing
	End Function

	Friend Sub KybdScroll(ByVal largeDecrement As Global.System.Windows.Forms.ScrollEventType)
	End Sub

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend Sub RegenerateVisibleRows(Optional ByVal value1 As Boolean = Nothing)
	End Sub

	Friend Sub Scroll(ByVal lineDown As RowScrollAction)
	End Sub

	Friend Sub ScrollRowIntoView(ByVal row As Object, Optional ByVal value2 As Boolean = Nothing, Optional ByVal value3 As Boolean = Nothing)
	End Sub

	Friend Sub SetDestroyVisibleRows()
	End Sub

	Friend Sub SetPivotItem(ByVal value1 As Object)
	End Sub

	Friend Sub EnsureScrollRegionFilled()
	End Sub

End Class
