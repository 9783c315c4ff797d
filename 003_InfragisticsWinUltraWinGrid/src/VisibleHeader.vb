''' <summary>
''' A header as shown in a column scroll region.
''' </summary>
Public Class VisibleHeader

	Private ReadOnly regionValue As ColScrollRegion
	Friend Header As HeaderBase = Nothing

	Friend Sub New(ByVal region As ColScrollRegion)
		Me.regionValue = region
	End Sub

End Class
