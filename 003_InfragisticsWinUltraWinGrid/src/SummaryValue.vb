Public Class SummaryValue
	Inherits SubObjectBase

	Friend ReadOnly Property Band() As TipStyle

	Friend ReadOnly Property BorderStyleResolved() As Object

	Friend Sub InvalidateItemAllRegions(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property IsStillValid() As Boolean

	Friend ReadOnly Property Layout() As UltraGridLayout

	Friend Sub OnSummaryValueChanged(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property ParentRows() As RowsCollection

	Friend Sub ResolveAppearance(ByVal ParamArray args() As Object)
	End Sub

	Friend ReadOnly Property SummarySettings() As SummarySettings

	Friend ReadOnly Property SummaryText() As String

	Friend ReadOnly Property ToolTipTextResolved() As String

	Friend ReadOnly Property Value() As Object

End Class
