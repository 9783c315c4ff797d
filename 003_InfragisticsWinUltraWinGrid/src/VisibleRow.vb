''' <summary>
''' A row as shown in a row scroll region.
''' </summary>
Public Class VisibleRow

	Private ReadOnly regionValue As RowScrollRegion
	Friend Row As UltraGridRow = Nothing

	Friend Sub New(ByVal region As RowScrollRegion)
		Me.regionValue = region
	End Sub

End Class
